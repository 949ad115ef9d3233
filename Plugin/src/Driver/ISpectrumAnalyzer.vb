Namespace Driver

    ''' <summary>
    ''' スペクトラムアナライザー コントロールI/F
    ''' </summary>
    Public Interface ISpectrumAnalyzer
        Inherits IInst, ISaBasic, ISaSpecial, ISaSpecial2, ISaSpecial3, ISaSpecial4

        ''' <summary>分解能帯域幅リスト</summary>
        ReadOnly Property RbwItemsHz() As Long()

        ''' <summary>ビデオ帯域幅リスト</summary>
        ReadOnly Property VbwItemsHz() As Long()

        ''' <summary>検波リスト</summary>
        ReadOnly Property DetectorItems() As SaParameter.DetectorType()

        ''' <summary>プリアンプリスト</summary>
        ReadOnly Property PreampItems() As String()

        ''' <summary>
        ''' DC結合が可能な場合 True
        ''' </summary>
        ReadOnly Property DcCoupl() As Boolean


    End Interface

End Namespace
