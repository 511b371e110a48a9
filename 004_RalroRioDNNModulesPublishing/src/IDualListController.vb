''' <summary>
''' Adds or removes one item, given as a value and its text, for an article, a user and a portal,
''' and returns a Boolean result. The overloads take one more integer, Type, that the shorter forms
''' lack. Callers pair with AddRemoveEventArgs, which carries the same value, text and article plus
''' whether the item was added.
''' </summary>
Public Interface IDualListController
    Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean
    Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer) As Boolean
    Function AddItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean
    Function RemoveItem(ByVal value As String, ByVal text As String, ByVal articleid As Integer, ByVal userid As Integer, ByVal portalid As Integer, ByVal Type As Integer) As Boolean
End Interface
