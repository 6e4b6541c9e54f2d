Option Strict Off
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.ArcScene
Imports ESRI.ArcGIS.Framework

Public Class frmVerticalExaggeration

    Private pAppROT As IAppROT
    Private m_pSxDoc As ISxDocument

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Disposing closes the dialog without touching the scene.
        Me.Dispose()
    End Sub

    Private Sub frmVerticalExaggeration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetArcScenePointers()
        txtFactor.Text = m_pSxDoc.Scene.ExaggerationFactor.ToString
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Locates the running ArcScene and takes its document; with several running, the last one
    ''' started is taken.
    ''' </summary>
    Private Sub GetArcScenePointers()
        pAppROT = New AppROTClass
        For J As Integer = 0 To pAppROT.Count - 1
            If (pAppROT.Item(J).Name.Trim = "ArcScene") Then
                m_pSxDoc = CType(pAppROT.Item(J).Document, ISxDocument)
            End If
        Next J
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not IsNumeric(txtFactor.Text) Then
            MsgBox("Please enter a number for the vertical exaggeration", MsgBoxStyle.Critical, "3D Vertical Exaggeration")
            Exit Sub
        End If
        m_pSxDoc.Scene.ExaggerationFactor = CDbl(txtFactor.Text)
        m_pSxDoc.Scene.SceneGraph.RefreshViewers()
        Me.Dispose()
    End Sub

End Class
