<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Rate" %>
<div class="UMGRate">
<div class="UMGRating">Rating <span id="UMGRateAverage<%= ModuleId %>">-</span> (<span id="UMGRateTotal<%= ModuleId %>">0</span> ratings). Rate it:
<a href="javascript:void(0)" class="UMGStar" onclick="umgRate<%= ModuleId %>(1)">1</a> <a href="javascript:void(0)" class="UMGStar" onclick="umgRate<%= ModuleId %>(2)">2</a> <a href="javascript:void(0)" class="UMGStar" onclick="umgRate<%= ModuleId %>(3)">3</a> <a href="javascript:void(0)" class="UMGStar" onclick="umgRate<%= ModuleId %>(4)">4</a> <a href="javascript:void(0)" class="UMGStar" onclick="umgRate<%= ModuleId %>(5)">5</a></div>
<div id="UMGRateMessage<%= ModuleId %>" class="UMGRateMessage"></div>
<div id="UMGRateAbout<%= ModuleId %>" class="UMGAboutPhoto"></div>
</div>
<script type="text/javascript" src="<%= ResolveUrl("Scripts/Event.js") %>"></script>
<script type="text/javascript">
// "About this photo" and the rating of the photo of the page's address. The callbacks "load|<photo>" and
// "post|<photo>|<rating>" answer the average (3 characters), the number of ratings (5) and then the panel or a message.
(function () {
    var id = '<%= ModuleId %>', control = '<%= ID %>', photo = umgEvent.photoId();
    var show = function (answer, isPanel) {
        document.getElementById('UMGRateAverage' + id).innerHTML = answer.substr(0, 3);
        document.getElementById('UMGRateTotal' + id).innerHTML = parseInt(answer.substr(3, 5), 10);
        document.getElementById(isPanel ? 'UMGRateAbout' + id : 'UMGRateMessage' + id).innerHTML = answer.substr(8);
    };
    window['umgRate' + id] = function (rating) {
        if (photo) dnn.xmlhttp.doCallBack(control, 'post|' + photo + '|' + rating, function (answer) { show(answer, false); });
    };
    umgOnLoad(function () {
        if (photo) dnn.xmlhttp.doCallBack(control, 'load|' + photo, function (answer) { show(answer, true); });
        else document.getElementById('UMGRateAbout' + id).innerHTML = 'No photo chosen.';
    });
})();
</script>
