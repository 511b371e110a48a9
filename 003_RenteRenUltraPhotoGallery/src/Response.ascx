<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Response" %>
<div class="UMGComments">
<div id="UMGCommentList<%= ModuleId %>" class="UMGCommentList"></div>
<asp:Panel id="pnlPostComment" runat="server" CssClass="UMGPostComment">
<asp:Panel id="pnlNameEmail" runat="server">Name <input type="text" id="UMGCommentName<%= ModuleId %>" /> E-mail <input type="text" id="UMGCommentEmail<%= ModuleId %>" /></asp:Panel>
<textarea id="UMGCommentText<%= ModuleId %>" rows="4" cols="50"></textarea><br />
<input type="button" value="Post comment" onclick="umgPostComment<%= ModuleId %>()" />
</asp:Panel>
<asp:Label id="lblLoginToComment" runat="server" Visible="false" CssClass="Normal" Text="Please log in to comment." />
</div>
<script type="text/javascript">
// The comments of the photo of the page's address through the callbacks "load|<photo>|<page>" (a visitor's name and
// e-mail may come first: "<name>%<email>%|"), "post|<photo>|<comment>|<name>|<email>" and "delete|<comment>".
(function () {
    var id = '<%= ModuleId %>', control = '<%= ID %>', photo = umgEvent.photoId(), page = 0;
    var field = function (name) { return document.getElementById('UMGComment' + name + id); };
    var list = function () {
        dnn.xmlhttp.doCallBack(control, 'load|' + photo + '|' + page, function (answer) {
            var bar = answer.indexOf('|');
            if (answer.charAt(0) != '<' && bar >= 0) {
                var visitor = answer.substr(0, bar).split('%');
                if (field('Name') && !field('Name').value) field('Name').value = visitor[0];
                if (field('Email') && !field('Email').value) field('Email').value = visitor[1];
                answer = answer.substr(bar + 1);
            }
            document.getElementById('UMGCommentList' + id).innerHTML = answer;
        });
    };
    // the list's page links and delete links call these
    window.showComment = function (p) { page = p; list(); };
    window.deleteComment = function (itemId) { if (confirm('Delete this comment?')) dnn.xmlhttp.doCallBack(control, 'delete|' + itemId, list); };
    window['umgPostComment' + id] = function () {
        var text = field('Text').value;
        if (text.replace(/\s/g, '') == '') { alert('Please write a comment first.'); return; }
        var arg = 'post|' + photo + '|' + text + '|' + (field('Name') ? field('Name').value : '') + '|' + (field('Email') ? field('Email').value : '');
        dnn.xmlhttp.doCallBack(control, arg, function () { field('Text').value = ''; page = 0; list(); });
    };
    umgOnLoad(function () {
        if (photo) list();
        else document.getElementById('UMGCommentList' + id).innerHTML = 'No photo chosen.';
    });
})();
</script>
