#Region " Imports "

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

#End Region

Public Class form_about

#Region " Data Members "

    Public main_form As main_form

#End Region

#Region " Constructors "

    Public Sub New(ByVal main_form As main_form)
        MyBase.New()

        ' Stored before the dialog is shown; the Load handler reads it, so it must not be Nothing.
        Me.main_form = main_form
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub form_about_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lbl_copyright.Text = "Copyright 2003-2012 " + main_form.product_company
        Me.Text = "About " + main_form.product_name
    End Sub

    Private Sub button_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button_ok.Click
        Me.Close()
    End Sub

#End Region

    Private Sub lbl_copyright_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_copyright.Click

    End Sub
End Class
