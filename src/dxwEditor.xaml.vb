Imports System.IO
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.RichEdit

''' <summary>
''' Rich-text editor window that loads a document from a stream and gives the edited document back
''' through the Guardar callback.
''' </summary>
Public Class dxwEditor
    Private _FormatoGuardado As DevExpress.XtraRichEdit.DocumentFormat
    ''' <summary>
    ''' Callback that receives the saved document; when it is Nothing the save button is hidden.
    ''' </summary>
    Private _Guardar As Action(Of MemoryStream)

    Public Sub New(Documento As MemoryStream, Guardar As Action(Of MemoryStream), CargarDatosMailMerge As Action(Of RichEditControl), SoloLectura As Boolean)
        ' Short form of the constructor that loads and saves in OpenXml.
        Me.New(Documento, DevExpress.XtraRichEdit.DocumentFormat.OpenXml, DevExpress.XtraRichEdit.DocumentFormat.OpenXml, Guardar, CargarDatosMailMerge, SoloLectura)
    End Sub

    Public Sub New(Documento As MemoryStream, FormatoCarga As DevExpress.XtraRichEdit.DocumentFormat, FormatoGuardado As DevExpress.XtraRichEdit.DocumentFormat, Guardar As Action(Of MemoryStream), CargarDatosMailMerge As Action(Of RichEditControl), SoloLectura As Boolean)

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        _FormatoGuardado = FormatoGuardado
        _Guardar = Guardar
        ' With no document the editor starts empty.
        If Documento IsNot Nothing Then recEditor.LoadDocument(Documento, FormatoCarga)
        ' The merge data source gives the editor the list of fields to insert.
        If CargarDatosMailMerge IsNot Nothing Then CargarDatosMailMerge(recEditor)
        ' Because the button is hidden in read-only mode or without a callback, btGuardar_Click
        ' only runs when _Guardar is set.
        If SoloLectura OrElse Guardar Is Nothing Then btGuardar.Visibility = Visibility.Collapsed
    End Sub

    Private Sub btGuardar_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim ms As New MemoryStream
            recEditor.SaveDocument(ms, _FormatoGuardado)
            ' The stream is rewound after writing; otherwise the callback would start reading at
            ' the end and get no data.
            ms.Seek(0, SeekOrigin.Begin)
            _Guardar(ms)
            DialogResult = True
            Close()
        Catch ex As Exception
            ErrorNoControladoAp("dxwEditor", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub btCerrar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

End Class
