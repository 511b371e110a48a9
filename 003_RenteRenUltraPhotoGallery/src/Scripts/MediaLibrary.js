// The media library's lists: a click on a group's title folds or unfolds its items.
jQuery(function ($) {
    $('.UMGMediaLibrary').on('click', '.groupTitle', function () { $(this).next().toggle(); });
});
// A menu entry (its title holds the path of its media type or album) narrows the library to it.
function LibOpen(a) {
    var lib = jQuery(a).closest('.UMGMediaLibrary');
    lib.find('input[type=text]').val(a.title);
    lib.closest('form').submit();
}
