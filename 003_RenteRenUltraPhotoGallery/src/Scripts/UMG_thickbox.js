// What the Flash players call to show an item in the lightbox.
function UMGShowImage(url, caption) { tb_show(caption, url); }
