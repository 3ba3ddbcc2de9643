<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UploadForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(UploadForm))
        selectButton = New Button()
        fileListBox = New ListBox()
        uploadButton = New Button()
        progressPanel = New FlowLayoutPanel()
        SuspendLayout()
        ' 
        ' selectButton
        ' 
        resources.ApplyResources(selectButton, "selectButton")
        selectButton.Name = "selectButton"
        selectButton.UseVisualStyleBackColor = True
        ' 
        ' fileListBox
        ' 
        fileListBox.FormattingEnabled = True
        resources.ApplyResources(fileListBox, "fileListBox")
        fileListBox.Name = "fileListBox"
        ' 
        ' uploadButton
        ' 
        resources.ApplyResources(uploadButton, "uploadButton")
        uploadButton.Name = "uploadButton"
        uploadButton.UseVisualStyleBackColor = True
        ' 
        ' progressPanel
        ' 
        resources.ApplyResources(progressPanel, "progressPanel")
        progressPanel.Name = "progressPanel"
        ' 
        ' UploadForm
        ' 
        resources.ApplyResources(Me, "$this")
        Controls.Add(selectButton)
        Controls.Add(fileListBox)
        Controls.Add(progressPanel)
        Controls.Add(uploadButton)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Name = "UploadForm"
        ResumeLayout(False)
    End Sub

    Friend WithEvents selectButton As Button
    Friend WithEvents fileListBox As ListBox
    Friend WithEvents uploadButton As Button
    Friend WithEvents progressPanel As FlowLayoutPanel

End Class
