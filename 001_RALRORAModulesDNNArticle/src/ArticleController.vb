Imports System.Web

''' <summary>
''' An empty public class with no fields, properties or methods.
''' </summary>
Public Class ArticleController


End Class
