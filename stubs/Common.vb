' Stand-in for the com.sap.bi.et.common assembly (text services and the shared image list),
' which can't be had: only the members that src/ calls.
Namespace com.sap.bi.et.common

    Public Class BExTextServices
        ''' <summary>
        ''' The text with each placeholder &amp;1 … &amp;n replaced by the n-th parameter.
        ''' </summary>
        Public Shared Function ReplaceSAPParameters(ByVal iText As String, ByVal iParameters() As String) As String
            Dim lText As String = iText
            If lText Is Nothing OrElse iParameters Is Nothing Then Return lText
            ' The highest number goes first, so &1 does not eat the start of &10.
            For i As Integer = iParameters.Length To 1 Step -1
                lText = lText.Replace("&" & i.ToString(), iParameters(i - 1))
            Next
            Return lText
        End Function
    End Class

    Public Class BExSharedImageList
        Private Const ImageCount As Integer = 160
        Private Shared mSmallImageList As ImageList

        ''' <summary>
        ''' One shared list of blank 16x16 placeholder images (149 is redo, 152 undo).
        ''' </summary>
        Public Shared ReadOnly Property SmallImageList() As ImageList
            Get
                If mSmallImageList Is Nothing Then
                    mSmallImageList = New ImageList()
                    mSmallImageList.ImageSize = New Size(16, 16)
                    For i As Integer = 1 To ImageCount
                        mSmallImageList.Images.Add(New Bitmap(16, 16))
                    Next
                End If
                Return mSmallImageList
            End Get
        End Property
    End Class

End Namespace

Namespace com.sap.bi.et.common.appl

    ''' <summary>
    ''' Stand-in for the application log: a failed assert writes its message to the trace output.
    ''' </summary>
    Public Class Log
        Public Shared ReadOnly Trace As New LogChannel("Trace")
        Public Shared ReadOnly Debug As New LogChannel("Debug")

        Public Class LogChannel
            Private ReadOnly mName As String

            Friend Sub New(ByVal iName As String)
                mName = iName
            End Sub

            Public Sub Assert(ByVal iCondition As Boolean, ByVal iMessage As String, Optional ByVal iDetail As String = "")
                If Not iCondition Then
                    System.Diagnostics.Trace.WriteLine(iMessage & If(String.IsNullOrEmpty(iDetail), "", " " & iDetail), mName)
                End If
            End Sub
        End Class
    End Class

End Namespace
