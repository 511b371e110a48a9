<%@ Control Language="C#" AutoEventWireup="false" Inherits="RenteRen.UltraPhotoGallery.Map" %>
<div class="UMGMap">
<div id="UMGMapCanvas<%= ModuleId %>" class="UMGMapCanvas" style="width:<%= this["Width"] == "" ? "400" : this["Width"] %>px;height:<%= this["Height"] == "" ? "300" : this["Height"] %>px"></div>
<div id="UMGMapInfo<%= ModuleId %>" class="UMGMapInfo"></div>
<div id="UMGMapMark<%= ModuleId %>" class="UMGMapMark" style="<%= IsEditable ? "" : "display:none" %>">Latitude <input type="text" id="UMGMapLat<%= ModuleId %>" size="12" /> Longitude <input type="text" id="UMGMapLng<%= ModuleId %>" size="12" />
<input type="button" value="Mark" onclick="umgMapMark<%= ModuleId %>(document.getElementById('UMGMapLat<%= ModuleId %>').value, document.getElementById('UMGMapLng<%= ModuleId %>').value)" /></div>
</div>
<script type="text/javascript">
// The map of the photo of the page's address: the callback "load|<photo>" gives "<latitude>|<longitude>|<thumbnail>|<about>",
// "mark|<photo>|<latitude>|<longitude>" saves a position (a click on the map, or the fields) and gives the same.
(function () {
    var id = '<%= ModuleId %>', control = '<%= ID %>', photo = umgEvent.photoId(), editable = <%= IsEditable ? "true" : "false" %>;
    var show = function (answer) {
        var a = answer.split('|'), lat = parseFloat(a[0]), lng = parseFloat(a[1]);
        var info = document.getElementById('UMGMapInfo' + id);
        info.innerHTML = '<img src="' + a[2] + '" alt="" />' + a.slice(3).join('|') + '<p class="UMGMapPosition">' + (lat || lng ? lat + ', ' + lng : 'Not geotagged') + '</p>';
        document.getElementById('UMGMapLat' + id).value = a[0];
        document.getElementById('UMGMapLng' + id).value = a[1];
        if (window.GMap2) {
            var map = new GMap2(document.getElementById('UMGMapCanvas' + id)), point = new GLatLng(lat, lng);
            map.setCenter(point, lat || lng ? 10 : 1);
            if (lat || lng) map.addOverlay(new GMarker(point));
            if (editable) GEvent.addListener(map, 'click', function (overlay, p) { if (p) window['umgMapMark' + id](p.lat(), p.lng()); });
        }
    };
    window['umgMapMark' + id] = function (lat, lng) { dnn.xmlhttp.doCallBack(control, 'mark|' + photo + '|' + lat + '|' + lng, show); };
    umgOnLoad(function () {
        if (photo) dnn.xmlhttp.doCallBack(control, 'load|' + photo, show);
        else document.getElementById('UMGMapInfo' + id).innerHTML = 'No photo chosen.';
    });
})();
</script>
