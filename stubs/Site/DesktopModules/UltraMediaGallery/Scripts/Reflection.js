// Stand-in for the reflection.js image reflections (no registry serves it).
// Reflections under the images of a presentation: here the images are shown as they are.
