' Stand-in for GH_IO (host of Surface Components): one in-memory chunk tree that round-trips Write and Read.
Namespace GH_IO.Serialization
  Public Interface GH_ISerializable
    Function Write(writer As GH_IWriter) As Boolean
    Function Read(reader As GH_IReader) As Boolean
  End Interface

  Public Interface GH_IWriter
    ReadOnly Property Items As IList(Of GH_IO.Types.GH_Item)
    Sub SetBoolean(itemName As String, itemValue As Boolean)
    Sub SetInt32(itemName As String, itemValue As Integer)
    Sub SetDouble(itemName As String, itemValue As Double)
    Sub SetDouble(itemName As String, itemIndex As Integer, itemValue As Double)
  End Interface

  Public Interface GH_IReader
    Function ItemExists(itemName As String) As Boolean
    Function GetBoolean(itemName As String) As Boolean
    Function GetInt32(itemName As String) As Integer
    Function GetDouble(itemName As String) As Double
    Function GetDouble(itemName As String, itemIndex As Integer) As Double
    Function TryGetBoolean(itemName As String, ByRef value As Boolean) As Boolean
    Function TryGetInt32(itemName As String, ByRef value As Integer) As Boolean
  End Interface

  ''' <summary>A chunk of named items; it is both the writer and the reader of its items.</summary>
  Public Class GH_Chunk
    Implements GH_IWriter, GH_IReader

    ''' <summary>
    ''' The stub's chunk holds only named items and has no child chunks, whereas GH_IO chunks can
    ''' also hold nested chunks created and found by name.
    ''' </summary>
    Private ReadOnly _items As New List(Of GH_IO.Types.GH_Item)

    Public ReadOnly Property Items As IList(Of GH_IO.Types.GH_Item) Implements GH_IWriter.Items
      Get
        Return _items
      End Get
    End Property

    Private Sub SetItem(itemName As String, value As Object)
      Dim item As GH_IO.Types.GH_Item = Find(itemName)
      If item Is Nothing Then _items.Add(New GH_IO.Types.GH_Item(itemName, value)) Else item.Value = value
    End Sub

    Private Function Find(itemName As String) As GH_IO.Types.GH_Item
      Return _items.Find(Function(i) String.Equals(i.Name, itemName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function GetItem(itemName As String) As Object
      Dim item As GH_IO.Types.GH_Item = Find(itemName)
      If item Is Nothing Then Throw New KeyNotFoundException("Item '" & itemName & "' does not exist in this chunk.")
      Return item.Value
    End Function

    Public Sub SetBoolean(itemName As String, itemValue As Boolean) Implements GH_IWriter.SetBoolean
      SetItem(itemName, itemValue)
    End Sub
    Public Sub SetInt32(itemName As String, itemValue As Integer) Implements GH_IWriter.SetInt32
      SetItem(itemName, itemValue)
    End Sub
    Public Sub SetDouble(itemName As String, itemValue As Double) Implements GH_IWriter.SetDouble
      SetItem(itemName, itemValue)
    End Sub

    ''' <summary>One of a numbered set of items under one name, kept as "name(index)".</summary>
    Public Sub SetDouble(itemName As String, itemIndex As Integer, itemValue As Double) Implements GH_IWriter.SetDouble
      ' GH_IO keeps an item's index as a separate field. This stub folds the index into the name
      ' instead, so name "w" with index 2 is stored as the item "w(2)".
      SetItem(itemName & "(" & itemIndex & ")", itemValue)
    End Sub

    Public Function ItemExists(itemName As String) As Boolean Implements GH_IReader.ItemExists
      Return Find(itemName) IsNot Nothing
    End Function
    Public Function GetBoolean(itemName As String) As Boolean Implements GH_IReader.GetBoolean
      Return CBool(GetItem(itemName))
    End Function
    Public Function GetInt32(itemName As String) As Integer Implements GH_IReader.GetInt32
      Return CInt(GetItem(itemName))
    End Function
    Public Function GetDouble(itemName As String) As Double Implements GH_IReader.GetDouble
      Return CDbl(GetItem(itemName))
    End Function
    Public Function GetDouble(itemName As String, itemIndex As Integer) As Double Implements GH_IReader.GetDouble
      Return CDbl(GetItem(itemName & "(" & itemIndex & ")"))
    End Function
    Public Function TryGetBoolean(itemName As String, ByRef value As Boolean) As Boolean Implements GH_IReader.TryGetBoolean
      If Not ItemExists(itemName) Then Return False
      value = GetBoolean(itemName)
      Return True
    End Function
    Public Function TryGetInt32(itemName As String, ByRef value As Integer) As Boolean Implements GH_IReader.TryGetInt32
      If Not ItemExists(itemName) Then Return False
      value = GetInt32(itemName)
      Return True
    End Function
  End Class
End Namespace

Namespace GH_IO.Types
  ''' <summary>One named value of a chunk.</summary>
  Public Class GH_Item
    Public Sub New(name As String, value As Object)
      Me.Name = name
      Me.Value = value
    End Sub
    Public ReadOnly Property Name As String
    Public Property Value As Object
  End Class
End Namespace
