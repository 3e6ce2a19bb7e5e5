' A band's groups: each shows a header over its columns, which stand on LevelCount lines.

Public Class UltraGridGroup
	Private _band As UltraGridBand
	Private _key As String
	Private _header As GroupHeader
	Private _columns As New GroupColumnsCollection

	Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
		Me._band = band
		Me._key = key
		Me._header = New GroupHeader(Me)
	End Sub

	Public ReadOnly Property Key As String
		Get
			Return Me._key
		End Get
	End Property

	Friend ReadOnly Property Band As UltraGridBand
		Get
			Return Me._band
		End Get
	End Property

	Friend ReadOnly Property Header As GroupHeader
		Get
			Return Me._header
		End Get
	End Property

	' The group's columns in display order: level by level, left to right within a level.
	Public ReadOnly Property Columns As GroupColumnsCollection
		Get
			Return Me._columns
		End Get
	End Property
End Class

Friend Class GroupHeader
	Private _group As UltraGridGroup

	Friend Sub New(ByVal group As UltraGridGroup)
		Me._group = group
	End Sub

	Friend ReadOnly Property Group As UltraGridGroup
		Get
			Return Me._group
		End Get
	End Property

	Friend ReadOnly Property Band As UltraGridBand
		Get
			Return Me._group.Band
		End Get
	End Property
End Class

Public Class GroupsCollection
	Inherits ReadOnlyCollectionBase

	Private _band As UltraGridBand

	Friend Sub New(ByVal band As UltraGridBand)
		Me._band = band
	End Sub

	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridGroup
		Get
			For Each group As UltraGridGroup In Me.InnerList
				If group.Key = key Then Return group
			Next
			Throw New ArgumentException("No group has the key " & key & ".", "key")
		End Get
	End Property

	Public Function Add(ByVal key As String) As UltraGridGroup
		Dim group As New UltraGridGroup(Me._band, key)
		Me.InnerList.Add(group)
		Me._band.Layout.Grid.UpdateScrollBar()
		Me._band.Layout.DirtyDataArea()
		Return group
	End Function
End Class

Public Class GroupColumnsCollection
	Inherits ReadOnlyCollectionBase

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
		Get
			Return DirectCast(Me.InnerList(index), UltraGridColumn)
		End Get
	End Property

	' A column joins at the end of its level, so the columns stay ordered level by level.
	Friend Sub Add(ByVal column As UltraGridColumn)
		Dim index As Integer = Me.InnerList.Count
		While index > 0 AndAlso Me(index - 1).Level > column.Level
			index -= 1
		End While
		Me.InnerList.Insert(index, column)
	End Sub

	Friend Sub Remove(ByVal column As UltraGridColumn)
		Me.InnerList.Remove(column)
	End Sub

	' The order a drop gives: the headers' columns, level by level.
	Friend Sub SetOrder(ByVal headers As ArrayList)
		Me.InnerList.Clear()
		For Each header As ColumnHeader In headers
			Me.InnerList.Add(header.Column)
		Next
	End Sub
End Class

Friend Enum DropLocation
	Before
	After
End Enum

' Where dragged headers are dropped: before or after ColumnHeader, on the group header, or on
' an empty level of the group.
Friend Class DropLocationInfo
	Friend DropLocation As DropLocation
	Friend GroupHeader As GroupHeader
	Friend ColumnHeader As ColumnHeader
	Friend IsDropTargetGroup As Boolean
	Friend IsDropTargetEmptyLevel As Boolean
	Friend Level As Integer
End Class

' A header's place in a group: its level and its position within that level.
Friend Class PositionInfo
	Friend Level As Short
	Friend VisiblePos As Short
	Friend Group As UltraGridGroup
End Class
