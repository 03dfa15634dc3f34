Imports System.Drawing

''' <summary>
''' Describes how one kind of object is rendered: a type label, a size and a colour.
''' </summary>
Friend Interface IBObjectType

    ''' <summary>Describes the information content</summary>
    Property Type() As String

    ''' <summary>Size of point</summary>
    Property Size() As Single

    ''' <summary>Color of Point</summary>
    Property Color() As System.Drawing.Color

    ''' <summary>Points of the object</summary>
    ReadOnly Property Points() As ArrayList

End Interface
