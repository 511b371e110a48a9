// What the Flash players call to show an item in the lightbox.
function UMGShowImage(url, caption) { tb_show(caption, url); }
// What the photo calendar calls for the photos of a day or a week ("[T]<title>[U]<address>" for each): they
// show in the lightbox one after another, each click moves on.
function showBulkLightBox(list) {
    var items = list.split('[T]').slice(1), i = 0;
    var next = function () {
        if (i >= items.length) return;
        var item = items[i++].split('[U]');
        tb_show(item[0], item[1]);
        document.getElementById('TB_window').onclick = function () { tb_remove(); next(); };
    };
    next();
}
