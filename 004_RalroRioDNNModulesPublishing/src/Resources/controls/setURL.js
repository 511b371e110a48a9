// The image picker's side of the gallery window: the gallery calls setURL with the picker's id and the chosen image.
function setURL(id, url) {
    var field = document.getElementsByClassName('hidden_filePath' + id)[0];
    if (field) field.value = url;
    var thumb = document.getElementById('imgThumb' + id);
    if (thumb) { thumb.src = url; thumb.style.display = ''; }
}
