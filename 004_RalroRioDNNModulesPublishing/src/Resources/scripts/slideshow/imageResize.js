// Scales the header images whose container asks for a width in pixels or per cent (pfImageResize).
function pfImageResize(img, width, percent) {
    if (!img) return;
    img.style.width = percent ? width + '%' : width + 'px';
    img.style.height = 'auto';
}
