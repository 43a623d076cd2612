' Provides a log4net pattern converter that writes an indent into each formatted message. The
' indent depth and character are shared fields, so setting Indent or IndentChar changes the output
' of every layout using this converter at once.
Imports System.IO
Imports log4net.Core
Imports log4net.Layout.Pattern

Namespace IO
    Public Class VALRETIAIndentConverter
        Inherits PatternLayoutConverter

        Private Shared m_indentChar As Char = " "c
        Private Shared m_indent As UInteger = 0UI

        Public Shared Property IndentChar() As Char
            Get
                Return m_indentChar
            End Get
            Set(ByVal value As Char)
                m_indentChar = value
            End Set
        End Property

        Public Shared Property Indent() As UInteger
            Get
                Return m_indent
            End Get
            Set(ByVal value As UInteger)
                m_indent = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Protected Overrides Sub Convert(ByVal writer As TextWriter, ByVal loggingEvent As LoggingEvent)
            ' Writes IndentChar Indent times, so Indent 3 with '-' gives "---" and Indent 0 writes
            ' nothing.
            For i As Integer = 1 To CInt(Indent)
                writer.Write(IndentChar)
            Next
        End Sub

        Protected Overrides Sub Convert(ByVal writer As TextWriter, ByVal state As Object)
            For i As Integer = 1 To CInt(Indent)
                writer.Write(IndentChar)
            Next
        End Sub
    End Class
End Namespace
