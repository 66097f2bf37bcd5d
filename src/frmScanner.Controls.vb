' Declares two controls for the partial scanner form, a split container and a VIBlend data grid,
' both event-bindable.
Imports System.Threading
Imports System.Xml.Serialization
Imports VIBlend.WinForms.Utilities
Imports VIBlend.WinForms.DataGridView
Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form
#Region "Inizialization"

    ''' <summary>
    ''' Public, so code outside the form can reach it; WithEvents lets Handles clauses bind its
    ''' events.
    ''' </summary>
    Public WithEvents SplitCountainerDevices As System.Windows.Forms.SplitContainer
    Private WithEvents vdgvTelegrams As VIBlend.WinForms.DataGridView.vDataGridView
#End Region

#Region "Form Controls"




#End Region


End Class
