''' <summary>
''' Constructor part of CBMeshElement: an element starts with an empty node list that AddMeshNode
''' fills.
''' </summary>
Partial Class CBMeshElement
    Public Sub New()
        mMeshNodes = New List(Of Integer)
        mColor = System.Drawing.Color.Gray
        mSize = 1
        mType = "MeshElement"
    End Sub
End Class
