''' <summary>
''' Keys are stored lower-cased, so lookups ignore case, while _list keeps insertion order for index
''' access.
''' </summary>
Public Class FitsCollection(Of T)

   Private _dict As New System.Collections.Generic.Dictionary(Of String, T)
   Private _list As New System.Collections.Generic.List(Of T)

   ''' <summary>
   ''' Constructs a new instance of the FitsCollection class.
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' Removes all items from the collection.
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub Clear()
      ' Both stores must be cleared together to keep key and index access aligned.
      _dict.Clear()
      _list.Clear()
   End Sub

   ''' <summary>
   ''' Gets or sets item with the specified key in the collection.
   ''' </summary>
   ''' <param name="psKey">The specified key.</param>
   ''' <value>The value of the item.</value>
   ''' <remarks></remarks>
   Public Default Property Item(ByVal psKey As String) As T
      Get
         ' A missing key returns Nothing, meaning the default of T, rather than throwing. A
         ' Nothing key throws on ToLower.
         psKey = psKey.ToLower()
         If _dict.ContainsKey(psKey) Then
            Return _dict(psKey)
         End If
         Return Nothing
      End Get
      Set(ByVal value As T)
         psKey = psKey.ToLower()
         If _dict.ContainsKey(psKey) Then
            _list(_dict.Keys.ToList().IndexOf(psKey)) = value
            _dict(psKey) = value
         Else
            AddItem(psKey, value)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Gets item at the specified index in the collection.
   ''' </summary>
   ''' <param name="piIndex">The zero-based index of the element to get.</param>
   ''' <value>The value of the item.</value>
   ''' <remarks></remarks>
   Public Default ReadOnly Property Item(ByVal piIndex As Integer) As T
      Get
         ' An out-of-range index returns Nothing instead of throwing.
         If piIndex < 0 OrElse piIndex >= _list.Count Then
            Return Nothing
         End If
         Return _list(piIndex)
      End Get
   End Property

   ''' <summary>
   ''' Adds item with the specified key to the collection.
   ''' </summary>
   ''' <param name="psKey">The specified key.</param>
   ''' <param name="pItem">The item to add.</param>
   ''' <remarks></remarks>
   Public Sub AddItem(ByVal psKey As String, ByRef pItem As T)
      psKey = psKey.ToLower()
      ' A duplicate key is ignored, so the first item added under a key is kept.
      If Not _dict.ContainsKey(psKey) Then
         _dict.Add(psKey, pItem)
         _list.Add(pItem)
      End If
   End Sub

   ''' <summary>
   ''' Gets the collection of keys.
   ''' </summary>
   ''' <value>The collection of keys.</value>
   ''' <remarks></remarks>
   Public ReadOnly Property Keys() As System.Collections.Generic.Dictionary(Of String, T).KeyCollection
      Get
         ' Returns a live view holding the lower-cased forms of the keys.
         Return _dict.Keys
      End Get
   End Property

   ''' <summary>
   ''' Gets the number of items contained in the collection.
   ''' </summary>
   ''' <value>The number of items contained in the collection.</value>
   ''' <remarks></remarks>
   Public ReadOnly Property Count() As Integer
      Get
         Return _list.Count
      End Get
   End Property

   ''' <summary>
   ''' Determines whether the collection contains a specific item.
   ''' </summary>
   ''' <param name="psKey">The specified key to check.</param>
   ''' <returns>A boolean indicating whether the collection contains the specific key.</returns>
   ''' <remarks></remarks>
   Public Function ContainsKey(ByVal psKey As String) As Boolean
      Return _dict.ContainsKey(psKey.ToLower())
   End Function

End Class
