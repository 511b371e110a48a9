// The tag grouped grid: a thumbnail shows its title while the pointer is over it.
jQuery(function ($) {
    $('.UMGTagGroupedGrid').on('mouseenter mouseleave', 'img[title]', function (e) { $(this).css('opacity', e.type == 'mouseenter' ? 0.8 : 1); });
});
