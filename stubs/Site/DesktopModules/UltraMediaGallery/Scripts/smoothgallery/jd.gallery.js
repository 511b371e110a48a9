// Stand-in for the SmoothGallery plug-in (no registry serves it).
// The gallery set the SmoothGallery presentation calls: its galleries (div.galleryElement) of images
// (div.imageElement with img.full, h3 title and p text), one image shown at a time; timed ones change by themselves.
function gallerySet(element, options) {
    options = options || {};
    var galleries = element ? element.querySelectorAll('.galleryElement') : [];
    for (var g = 0; g < galleries.length; g++) (function (gallery) {
        var images = gallery.querySelectorAll('.imageElement'), index = 0;
        var show = function () { for (var i = 0; i < images.length; i++) images[i].style.display = i == index ? 'block' : 'none'; };
        for (var i = 0; i < images.length; i++) { var t = images[i].querySelector('img.thumbnail'); if (t) t.style.display = 'none'; }
        show();
        gallery.onclick = function () { index = (index + 1) % images.length; show(); };
        if (options.timed && images.length > 1) setInterval(gallery.onclick, options.delay || 5000);
    })(galleries[g]);
}
