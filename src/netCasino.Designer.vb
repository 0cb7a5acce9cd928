<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class netCasino
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.iniciar = New System.Windows.Forms.Button()
        Me.parar = New System.Windows.Forms.Button()
        Me.registre = New System.Windows.Forms.TextBox()
        Me.Temporitzador = New System.Windows.Forms.Timer(Me.components)
        Me.registreLBL = New System.Windows.Forms.Label()
        Me.esborra_registre = New System.Windows.Forms.Button()
        Me.opcionsLBL = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.RectangleShape6 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.RectangleShape5 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.RectangleShape4 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.RectangleShape3 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.RectangleShape2 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.RectangleShape1 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.sortir = New System.Windows.Forms.Button()
        Me.registre_daus = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.registre_ruleta = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.registre_blackjack = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.registre_jugador = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'iniciar
        '
        Me.iniciar.Location = New System.Drawing.Point(38, 45)
        Me.iniciar.Name = "iniciar"
        Me.iniciar.Size = New System.Drawing.Size(75, 23)
        Me.iniciar.TabIndex = 0
        Me.iniciar.Text = "Iniciar"
        Me.iniciar.UseVisualStyleBackColor = True
        '
        'parar
        '
        Me.parar.Location = New System.Drawing.Point(288, 45)
        Me.parar.Name = "parar"
        Me.parar.Size = New System.Drawing.Size(75, 23)
        Me.parar.TabIndex = 1
        Me.parar.Text = "Parar"
        Me.parar.UseVisualStyleBackColor = True
        '
        'registre
        '
        Me.registre.Location = New System.Drawing.Point(29, 143)
        Me.registre.Multiline = True
        Me.registre.Name = "registre"
        Me.registre.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.registre.Size = New System.Drawing.Size(357, 169)
        Me.registre.TabIndex = 2
        '
        'registreLBL
        '
        Me.registreLBL.AutoSize = True
        Me.registreLBL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.registreLBL.Location = New System.Drawing.Point(26, 109)
        Me.registreLBL.Name = "registreLBL"
        Me.registreLBL.Size = New System.Drawing.Size(227, 17)
        Me.registreLBL.TabIndex = 3
        Me.registreLBL.Text = "Registre partides multijugador"
        '
        'esborra_registre
        '
        Me.esborra_registre.Location = New System.Drawing.Point(134, 45)
        Me.esborra_registre.Name = "esborra_registre"
        Me.esborra_registre.Size = New System.Drawing.Size(130, 23)
        Me.esborra_registre.TabIndex = 4
        Me.esborra_registre.Text = "Esborra registres"
        Me.esborra_registre.UseVisualStyleBackColor = True
        '
        'opcionsLBL
        '
        Me.opcionsLBL.AutoSize = True
        Me.opcionsLBL.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opcionsLBL.Location = New System.Drawing.Point(35, 9)
        Me.opcionsLBL.Name = "opcionsLBL"
        Me.opcionsLBL.Size = New System.Drawing.Size(165, 17)
        Me.opcionsLBL.TabIndex = 5
        Me.opcionsLBL.Text = "OPCIONS GENERALS"
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.RectangleShape6, Me.RectangleShape5, Me.RectangleShape4, Me.RectangleShape3, Me.RectangleShape2, Me.RectangleShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(792, 555)
        Me.ShapeContainer1.TabIndex = 6
        Me.ShapeContainer1.TabStop = False
        '
        'RectangleShape6
        '
        Me.RectangleShape6.Location = New System.Drawing.Point(406, 119)
        Me.RectangleShape6.Name = "RectangleShape6"
        Me.RectangleShape6.Size = New System.Drawing.Size(374, 208)
        '
        'RectangleShape5
        '
        Me.RectangleShape5.Location = New System.Drawing.Point(16, 339)
        Me.RectangleShape5.Name = "RectangleShape5"
        Me.RectangleShape5.Size = New System.Drawing.Size(250, 210)
        '
        'RectangleShape4
        '
        Me.RectangleShape4.Location = New System.Drawing.Point(532, 339)
        Me.RectangleShape4.Name = "RectangleShape4"
        Me.RectangleShape4.Size = New System.Drawing.Size(250, 210)
        '
        'RectangleShape3
        '
        Me.RectangleShape3.Location = New System.Drawing.Point(274, 339)
        Me.RectangleShape3.Name = "RectangleShape3"
        Me.RectangleShape3.Size = New System.Drawing.Size(250, 210)
        '
        'RectangleShape2
        '
        Me.RectangleShape2.Location = New System.Drawing.Point(14, 17)
        Me.RectangleShape2.Name = "RectangleShape2"
        Me.RectangleShape2.Size = New System.Drawing.Size(761, 76)
        '
        'RectangleShape1
        '
        Me.RectangleShape1.Location = New System.Drawing.Point(16, 119)
        Me.RectangleShape1.Name = "RectangleShape1"
        Me.RectangleShape1.Size = New System.Drawing.Size(383, 208)
        '
        'sortir
        '
        Me.sortir.Location = New System.Drawing.Point(684, 45)
        Me.sortir.Name = "sortir"
        Me.sortir.Size = New System.Drawing.Size(75, 23)
        Me.sortir.TabIndex = 7
        Me.sortir.Text = "Sortir"
        Me.sortir.UseVisualStyleBackColor = True
        '
        'registre_daus
        '
        Me.registre_daus.Location = New System.Drawing.Point(288, 374)
        Me.registre_daus.Multiline = True
        Me.registre_daus.Name = "registre_daus"
        Me.registre_daus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.registre_daus.Size = New System.Drawing.Size(223, 169)
        Me.registre_daus.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(294, 339)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 17)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Partides multijugador daus"
        '
        'registre_ruleta
        '
        Me.registre_ruleta.Location = New System.Drawing.Point(542, 374)
        Me.registre_ruleta.Multiline = True
        Me.registre_ruleta.Name = "registre_ruleta"
        Me.registre_ruleta.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.registre_ruleta.Size = New System.Drawing.Size(234, 169)
        Me.registre_ruleta.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(552, 339)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(209, 17)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Partides multijugador ruleta"
        '
        'registre_blackjack
        '
        Me.registre_blackjack.Location = New System.Drawing.Point(21, 371)
        Me.registre_blackjack.Multiline = True
        Me.registre_blackjack.Name = "registre_blackjack"
        Me.registre_blackjack.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.registre_blackjack.Size = New System.Drawing.Size(232, 172)
        Me.registre_blackjack.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(26, 339)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(234, 17)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Partides multijugador blackjack"
        '
        'registre_jugador
        '
        Me.registre_jugador.Location = New System.Drawing.Point(419, 143)
        Me.registre_jugador.Multiline = True
        Me.registre_jugador.Name = "registre_jugador"
        Me.registre_jugador.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.registre_jugador.Size = New System.Drawing.Size(357, 169)
        Me.registre_jugador.TabIndex = 14
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(428, 109)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(216, 17)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Registre partides un jugador"
        '
        'netCasino
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 555)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.registre_jugador)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.registre_blackjack)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.registre_ruleta)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.registre_daus)
        Me.Controls.Add(Me.sortir)
        Me.Controls.Add(Me.opcionsLBL)
        Me.Controls.Add(Me.esborra_registre)
        Me.Controls.Add(Me.registreLBL)
        Me.Controls.Add(Me.registre)
        Me.Controls.Add(Me.parar)
        Me.Controls.Add(Me.iniciar)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Name = "netCasino"
        Me.Text = "NET.Casino Server Manager v1.0"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents iniciar As System.Windows.Forms.Button
    Friend WithEvents parar As System.Windows.Forms.Button
    Friend WithEvents registre As System.Windows.Forms.TextBox
    Friend WithEvents Temporitzador As System.Windows.Forms.Timer
    Friend WithEvents registreLBL As System.Windows.Forms.Label
    Friend WithEvents esborra_registre As System.Windows.Forms.Button
    Friend WithEvents opcionsLBL As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents RectangleShape2 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents sortir As System.Windows.Forms.Button
    Friend WithEvents registre_daus As System.Windows.Forms.TextBox
    Friend WithEvents RectangleShape3 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents registre_ruleta As System.Windows.Forms.TextBox
    Friend WithEvents RectangleShape4 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RectangleShape5 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents registre_blackjack As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RectangleShape6 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents registre_jugador As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
