Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAboutBoxTRANSYT
Inherits FrameworkGui.Forms.frmAboutBox


    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
        Me.lblLicenceAimsunLink = New System.Windows.Forms.Label()
        Me.lblLicenceARCADY = New System.Windows.Forms.Label()
        Me.lblLicencePICADY = New System.Windows.Forms.Label()
        Me.lblVissimLink = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblAppName
        '
        Me.lblAppName.Location = New System.Drawing.Point(11, 181)
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(12, 216)
        '
        'lblLicence
        '
        Me.lblLicence.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicence.Location = New System.Drawing.Point(208, 201)
        Me.lblLicence.Size = New System.Drawing.Size(313, 11)
        Me.lblLicence.Text = "TRANSYT lblLicence aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
        Me.lblLicence.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 254)
        Me.Label1.Size = New System.Drawing.Size(240, 11)
        Me.Label1.Text = "Copyright © 2019 by ELVITRO.  All rights reserved."
        '
        'lblVersionExtraInfo
        '
        Me.lblVersionExtraInfo.Location = New System.Drawing.Point(12, 234)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 267)
        Me.Label2.Text = "Adapted from TRANSYT/10 which is Crown Copyright by the permission of the control" & _
    "ler of HMSO"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(472, 248)
        '
        'lblLicenceAimsunLink
        '
        Me.lblLicenceAimsunLink.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenceAimsunLink.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLicenceAimsunLink.Location = New System.Drawing.Point(435, 118)
        Me.lblLicenceAimsunLink.Name = "lblLicenceAimsunLink"
        Me.lblLicenceAimsunLink.Size = New System.Drawing.Size(265, 11)
        Me.lblLicenceAimsunLink.TabIndex = 11
        Me.lblLicenceAimsunLink.Text = "Aimsun Link Licence aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
        Me.lblLicenceAimsunLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLicenceAimsunLink.Visible = False
        '
        'lblLicenceARCADY
        '
        Me.lblLicenceARCADY.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenceARCADY.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLicenceARCADY.Location = New System.Drawing.Point(266, 215)
        Me.lblLicenceARCADY.Name = "lblLicenceARCADY"
        Me.lblLicenceARCADY.Size = New System.Drawing.Size(255, 11)
        Me.lblLicenceARCADY.TabIndex = 12
        Me.lblLicenceARCADY.Text = "ARCADY Licence aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
        Me.lblLicenceARCADY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLicencePICADY
        '
        Me.lblLicencePICADY.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicencePICADY.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLicencePICADY.Location = New System.Drawing.Point(269, 229)
        Me.lblLicencePICADY.Name = "lblLicencePICADY"
        Me.lblLicencePICADY.Size = New System.Drawing.Size(252, 11)
        Me.lblLicencePICADY.TabIndex = 13
        Me.lblLicencePICADY.Text = "PICADY Licence aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
        Me.lblLicencePICADY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVissimLink
        '
        Me.lblVissimLink.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVissimLink.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVissimLink.Location = New System.Drawing.Point(435, 132)
        Me.lblVissimLink.Name = "lblVissimLink"
        Me.lblVissimLink.Size = New System.Drawing.Size(265, 11)
        Me.lblVissimLink.TabIndex = 14
        Me.lblVissimLink.Text = "Vissim Link Licence aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
        Me.lblVissimLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblVissimLink.Visible = False
        '
        'frmAboutBoxTRANSYT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = Global.GuiResources.UiResources.splash_new_logo
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(545, 284)
        Me.Controls.Add(Me.lblVissimLink)
        Me.Controls.Add(Me.lblLicencePICADY)
        Me.Controls.Add(Me.lblLicenceARCADY)
        Me.Controls.Add(Me.lblLicenceAimsunLink)
        Me.Name = "frmAboutBoxTRANSYT"
        Me.Controls.SetChildIndex(Me.ProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.lblAppName, 0)
        Me.Controls.SetChildIndex(Me.lblLicence, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.lblVersionExtraInfo, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.btnOK, 0)
        Me.Controls.SetChildIndex(Me.lblLicenceAimsunLink, 0)
        Me.Controls.SetChildIndex(Me.lblLicenceARCADY, 0)
        Me.Controls.SetChildIndex(Me.lblLicencePICADY, 0)
        Me.Controls.SetChildIndex(Me.lblVissimLink, 0)
        Me.Controls.SetChildIndex(Me.lblVersion, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region "Form Members"
    Friend WithEvents lblLicenceAimsunLink As Label

    Friend WithEvents lblLicenceARCADY As Label
    Friend WithEvents lblLicencePICADY As Label
    Friend WithEvents lblVissimLink As Label
#End Region

End Class
End Namespace
