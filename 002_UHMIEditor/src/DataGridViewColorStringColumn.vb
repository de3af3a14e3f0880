''' <summary>
''' Column whose cells are built from DataGridViewColorStringCell, so each one stores a color as a
''' string and is edited through ColorStringEditingControl. Setting CellTemplate to any other cell
''' type throws InvalidCastException, while Nothing is accepted.
''' </summary>
Public Class DataGridViewColorStringColumn
    Inherits DataGridViewColumn
    Public Sub New()
        MyBase.New(New DataGridViewColorStringCell())
    End Sub
    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Ensure that the cell used for the template is a DataGridViewColorStringCell.
            If (Not (value) Is Nothing) AndAlso Not GetType(DataGridViewColorStringCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a DataGridViewColorStringCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

End Class
