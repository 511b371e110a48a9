// The media library's lists: a click on a group's title folds or unfolds its items.
jQuery(function ($) {
    $('.UMGMediaLibrary').on('click', '.groupTitle', function () { $(this).next().toggle(); });
});
