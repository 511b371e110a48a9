// Reflections under the images of a presentation: here the images are shown as they are.
