Namespace Options

    Public Module Options

        ''' <summary>
        ''' The band table of the Radio Regulations, in MHz.
        ''' </summary>
        Public FreqBands As New FrequencyBands( _
            New FrequencyBands.Band("VLF", 0.003, 0.03), _
            New FrequencyBands.Band("LF", 0.03, 0.3), _
            New FrequencyBands.Band("MF", 0.3, 3), _
            New FrequencyBands.Band("HF", 3, 30), _
            New FrequencyBands.Band("VHF", 30, 300), _
            New FrequencyBands.Band("UHF", 300, 3000), _
            New FrequencyBands.Band("SHF", 3000, 30000), _
            New FrequencyBands.Band("EHF", 30000, 300000))

        ''' <summary>
        ''' The gap in MHz that merging ignores. At 0 only ranges that touch or overlap merge.
        ''' </summary>
        Public FreqIgnoreGap As Double = 0

    End Module

End Namespace
