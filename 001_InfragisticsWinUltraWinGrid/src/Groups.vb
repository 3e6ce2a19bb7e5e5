' The types OrderedDropColumns and OrderedGroupColLevels read. The grid has no groups or
' header drag yet, so nothing creates a group or a drop location.

Friend Class UltraGridGroup
	Private _band As UltraGridBand
	Private _header As GroupHeader
	Private _columns As New GroupColumnsCollection

	Friend Sub New(ByVal band As UltraGridBand)
		Me._band = band
		Me._header = New GroupHeader(Me)
	End Sub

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

	' The group's columns in display order.
	Friend ReadOnly Property Columns As GroupColumnsCollection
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

Friend Class GroupColumnsCollection
	Inherits ReadOnlyCollectionBase

	Default Friend ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
		Get
			Return DirectCast(Me.InnerList(index), UltraGridColumn)
		End Get
	End Property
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
