<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.ShoppingCart" %>
<asp:Panel id="pnlShoppingCart" runat="server" CssClass="UMGShoppingCart">
<asp:Image id="imgCart" runat="server" ImageUrl="~/DesktopModules/UltraMediaGallery/images/cart.png" AlternateText="Shopping cart" /> Shopping cart
<table id="tblMyCart" runat="server" class="UMGCart"><tr><td><div id="UMGCart<%= ModuleId %>"></div></td></tr></table>
<asp:HyperLink id="lnkCheckout" runat="server" Text="Check out" CssClass="UMGCheckout" />
<asp:Label id="lblJavascript" runat="server" />
</asp:Panel>
<script type="text/javascript">
// The cart through the callbacks "add|<photo>|<thumbnail>" (a photo put in the cart, the event "addtocart" of the
// about-this-photo panel), "remove|<download>" and "list": each answers the cart's table, after "<message>|" when it
// has something to say.
(function () {
    var id = '<%= ModuleId %>', control = '<%= ID %>', queue = [], busy = false;
    var show = function (answer) {
        var table = answer.indexOf('<table'), head = table > 0 ? answer.substr(0, table) : '';
        if (head.indexOf('|') >= 0) alert(head.substr(0, head.lastIndexOf('|')));
        document.getElementById('UMGCart' + id).innerHTML = answer.substr(table);
    };
    var call = function (arg) {
        busy = true;
        dnn.xmlhttp.doCallBack(control, arg, function (answer) {
            show(answer);
            busy = false;
            if (queue.length) { var item = queue.shift(); call('add|' + item.id + '|' + item.tn); }
        });
    };
    window.RemoveItem = function (downloadId) { if (!busy) call('remove|' + downloadId); };
    umgEvent.listen('addtocart', function (item) { queue.push(item); if (!busy) { queue.shift(); call('add|' + item.id + '|' + item.tn); } });
    if (!busy) call('list');
})();
</script>
