' Stand-in for the vendor's licence library, which can't be had here. It is the licence check
' and always refuses: the net print server is not allowed and the printer quota is 0. No key,
' setting, variable, date or call turns it on.
Namespace Tharo.Easylabel.Features

    Public Enum ProgramType
        DEMO
    End Enum

    Public Class EasylabelFeatures

        Public Sub New(ByVal unused As Boolean)
        End Sub

        Public ReadOnly Property AllowNetPrintServer() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property TheEasylabelProgramType() As ProgramType
            Get
                Return ProgramType.DEMO
            End Get
        End Property

        Public ReadOnly Property NetPrintServerPrinterCount() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function NumberofBatchesIsLimited(ByRef maximum As Integer) As Boolean
            maximum = 0
            Return True
        End Function

        Public Function NumberofLabelsPrintedIsLimited(ByRef maximum As Integer) As Boolean
            maximum = 0
            Return True
        End Function

    End Class

End Namespace
