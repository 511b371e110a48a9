// The presentations' calls into the lightbox for any item: an image by its address, other media
// (video, audio, Flash) as an HTML5 element or an embed, and HTML content as it is.
function hsExpandMedia(a, title, type, src, width, height, html5) {
    var size = ' width="' + (width || 480) + '" height="' + (height || 360) + '"';
    if (/^(Image|Photo|Picture|HTML|Slide)$/.test(type)) return hs.show('<img src="' + src + '" style="max-width:90%;max-height:80%" />', title);
    if (type == 'Audio') return hs.show('<audio controls src="' + src + '"></audio>', title);
    if (type == 'Video' && html5) return hs.show('<video controls' + size + ' src="' + src + '"></video>', title);
    return hs.show('<embed src="' + src + '"' + size + ' />', title);
}
function hsExpand(a, title, html) {
    return hs.show(decodeURIComponent(html || ''), title);
}
