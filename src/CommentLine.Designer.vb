Partial Class CommentLine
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Line3D1 As Line3D

    'NOTA: el Diseñador requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador.  
    'No lo modifique con el editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Line3D1 = New Line3D()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Text"
        '
        'Line3D1
        '
        Me.Line3D1.Anchor = CType(0, System.Windows.Forms.AnchorStyles)
        Me.Line3D1.Color1 = System.Drawing.Color.Gray
        Me.Line3D1.Color2 = System.Drawing.Color.White
        Me.Line3D1.Location = New System.Drawing.Point(56, 11)
        Me.Line3D1.Name = "Line3D1"
        Me.Line3D1.Size = New System.Drawing.Size(456, 3)
        Me.Line3D1.TabIndex = 1
        '
        'CommentLine
        '
        Me.Controls.Add(Me.Line3D1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CommentLine"
        Me.Size = New System.Drawing.Size(520, 32)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
