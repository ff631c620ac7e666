' Holds application-wide state in shared members: display flags, text and status colours, the
' OpenGL fonts, printer settings, and the file and status-bar managers. ParseCommandLineFlags is
' the startup step. It reads the debug and regression flags, captures the printer page settings
' and creates the two managers, so FileManager and StatusManager stay Nothing until it runs. The
' font properties have no default values and must be assigned by other code before text is drawn.
' The print properties only change when ReadPrinterSettings is called again.
Imports System.Drawing.Printing
Imports App.Utilities
Imports App.FileManagement
Imports App.FileLoading

Namespace App.Common
Friend Class AppState

    Public Shared ShowHiddenItems As Boolean = False
    ''' <summary>
    ''' This string is shown in place of a value that is missing.
    ''' </summary>
    Public Shared EmptyValueMarker As String = "?"

    Public Shared DebugMode As Boolean = False
    Public Shared RegressionMode As Boolean = False
    Public Shared ShowWarnings As Boolean = False

    ''' <summary>
    ''' Protected and exposed only through a read-only property, so only this class or a derived
    ''' class can change the value.
    ''' </summary>
    Protected Shared _pcuLength As Double = 5.75
    Public Shared ReadOnly Property PcuLength() As Double
        Get
            Return _pcuLength
        End Get
    End Property

    Public Shared DefaultTextColor As New Colour(Color.White)
    Public Shared HeaderTextColor As New Colour(Color.White)
    Public Shared LabelTextColor As New Colour(Color.White)
    Public Shared TitleTextColor As New Colour(Color.White)
    Public Shared AlertColor As New Colour(255, 30, 105)
    Public Shared HighlightColor As New Colour(Color.Yellow)
    Public Shared PassColor As New Colour(48, 255, 55)
    Public Shared ShowMarkers As Boolean = False
    Public Shared KeyTextColor As New Colour(Color.White)
    Public Shared LastMessage As String = ""
    Public Shared IsRendering As Boolean = False
    Public Shared IsBusy As Boolean = False
    Public Shared Comparer As New Framework.Utilities.Sorting.GenericComparer

    ''' <summary>
    ''' This document is created when the class is first used. Its default page settings are what
    ''' ReadPrinterSettings copies.
    ''' </summary>
    Private Shared _printDocument As New PrintDocument
    Public Shared ReadOnly Property PrintDocument() As PrintDocument
        Get
            Return _printDocument
        End Get
    End Property

    Private Shared _printSize As New RectangleF
    Public Shared ReadOnly Property PrintSize() As RectangleF
        Get
            Return _printSize
        End Get
    End Property

    Private Shared _printLandscape As Boolean
    Public Shared ReadOnly Property PrintLandscape() As Boolean
        Get
            Return _printLandscape
        End Get
    End Property

    ''' <summary>
    ''' Copies the printable area and the orientation from the default page settings. Any exception
    ''' is swallowed, and the previous values are kept. Before the first successful read, that means
    ''' an empty RectangleF and False.
    ''' </summary>
    Public Shared Sub ReadPrinterSettings()
        Try
            _printSize = _printDocument.DefaultPageSettings.PrintableArea
            _printLandscape = _printDocument.DefaultPageSettings.Landscape
        Catch
        End Try
    End Sub

    Private Shared _fileManager As OpenFileManager
    Public Shared ReadOnly Property FileManager() As OpenFileManager
        Get
            Return _fileManager
        End Get
    End Property

    Private Shared _statusManager As StatusBarManager
    Public Shared ReadOnly Property StatusManager() As StatusBarManager
        Get
            Return _statusManager
        End Get
    End Property

    ''' <summary>
    ''' Every command-line argument is compared as an exact, case-sensitive string. An argument that
    ''' matches neither flag is ignored, and a repeated flag just sets True again.
    ''' </summary>
    Public Shared Sub ParseCommandLineFlags()
        For Each arg As String In System.Environment.GetCommandLineArgs()
            If arg = "/debug_sfngjkd" Then
                DebugMode = True
            End If
            If arg = "/regression_plmsedh" Then
                RegressionMode = True
            End If
        Next

        ' Calling this again replaces both managers with new instances. Objects that hold the old
        ' ones, for example a RecentFilesTracker listening to the file manager, keep the old
        ' instance.
        ReadPrinterSettings()
        _fileManager = New OpenFileManager
        _statusManager = New StatusBarManager
    End Sub

    Private Shared _fontManager As OpenGLFont.FontManager = New OpenGLFont.FontManager
    Public Shared Property FontManager() As OpenGLFont.FontManager
        Get
            Return _fontManager
        End Get
        Set(ByVal value As OpenGLFont.FontManager)
            _fontManager = value
        End Set
    End Property

    Private Shared _fontNormal As OpenGLFont.FontGeneric
    Public Shared Property FontNormal() As OpenGLFont.FontGeneric
        Get
            Return _fontNormal
        End Get
        Set(ByVal value As OpenGLFont.FontGeneric)
            _fontNormal = value
        End Set
    End Property

    Private Shared _fontBold As OpenGLFont.FontGeneric
    Public Shared Property FontBold() As OpenGLFont.FontGeneric
        Get
            Return _fontBold
        End Get
        Set(ByVal value As OpenGLFont.FontGeneric)
            _fontBold = value
        End Set
    End Property

    Private Shared _fontKey As OpenGLFont.FontGeneric
    Public Shared Property FontKey() As OpenGLFont.FontGeneric
        Get
            Return _fontKey
        End Get
        Set(ByVal value As OpenGLFont.FontGeneric)
            _fontKey = value
        End Set
    End Property

End Class
End Namespace
