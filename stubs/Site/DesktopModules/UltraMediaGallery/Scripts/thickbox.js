// Stand-in for the ThickBox lightbox (no registry serves it).
// The lightbox the Flash presentations call (tb_show(caption, url)): the image over the page; a click closes it.
function tb_show(caption, url) {
    var box = document.createElement('div');
    box.id = 'TB_window';
    box.style.cssText = 'position:fixed;left:0;top:0;right:0;bottom:0;background:rgba(0,0,0,.75);z-index:10000;text-align:center;padding-top:40px;color:#fff;cursor:pointer';
    box.innerHTML = '<img src="' + url + '" style="max-width:90%;max-height:80%" /><div id="TB_caption">' + (caption || '') + '</div>';
    box.onclick = function () { document.body.removeChild(box); };
    document.body.appendChild(box);
}
function tb_remove() {
    var box = document.getElementById('TB_window');
    if (box) box.parentNode.removeChild(box);
}
