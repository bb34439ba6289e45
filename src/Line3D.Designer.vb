Partial Class Line3D
    Inherits System.Windows.Forms.UserControl

#Region " Componentes Generados por el Diseñador "

    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador
        InitializeComponent()
    End Sub

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador.  
    'No lo modifique con el editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'Line3D
        '
        Me.Name = "Line3D"
        Me.Size = New System.Drawing.Size(348, 50)

    End Sub

#End Region

End Class
