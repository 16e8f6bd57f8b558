Namespace BO

    ''' <summary>
    ''' The date arithmetic of the planned manager fee and of the team's costs (100's
    ''' OutsourceVolumeCalculator caps the accrual dates with it).
    ''' </summary>
    Public NotInheritable Class PlannedManagerFeeCalculator

        ''' <summary>The earlier of two dates.</summary>
        Public Shared Function AMIN1(ByVal first As Date, ByVal second As Date) As Date
            Return If(second < first, second, first)
        End Function

        ''' <summary>The later of two dates.</summary>
        Public Shared Function AMAX1(ByVal first As Date, ByVal second As Date) As Date
            Return If(second > first, second, first)
        End Function

    End Class

End Namespace
