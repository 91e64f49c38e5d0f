Namespace My.Resources
    ''' <summary>The texts of the profile statistics dialog (frmETS_Stats): its table rows, number format and export.</summary>
    Partial Friend Module Resources
        ''' <summary>
        ''' Like every property here, the key is the property's own name, and the entry's text is
        ''' returned as stored, with no formatting done and no placeholder filled in at this point.
        ''' </summary>
        Friend ReadOnly Property Msg_ExportStatsFail() As String
            Get
                Return ResourceManager.GetString("Msg_ExportStatsFail")
            End Get
        End Property
        ''' <summary>
        ''' The text is only read here; whatever number format it holds takes effect only where a
        ''' caller applies it.
        ''' </summary>
        Friend ReadOnly Property Msg_StatsPrecision() As String
            Get
                Return ResourceManager.GetString("Msg_StatsPrecision")
            End Get
        End Property
        ''' <summary>
        ''' What this gives depends on the current culture's resources like the other texts; with no
        ''' entry it is Nothing, which the &amp; operator joins as nothing at all.
        ''' </summary>
        Friend ReadOnly Property Word_TabChar() As String
            Get
                Return ResourceManager.GetString("Word_TabChar")
            End Get
        End Property
        ''' <summary>
        ''' Each of these row labels is looked up on its own, so the order of the properties in this
        ''' module has no effect on what any of them returns.
        ''' </summary>
        Friend ReadOnly Property TblStat_Name() As String
            Get
                Return ResourceManager.GetString("TblStat_Name")
            End Get
        End Property
        Friend ReadOnly Property TblStat_HorDist() As String
            Get
                Return ResourceManager.GetString("TblStat_HorDist")
            End Get
        End Property
        Friend ReadOnly Property TblStat_TotNegDist() As String
            Get
                Return ResourceManager.GetString("TblStat_TotNegDist")
            End Get
        End Property
        Friend ReadOnly Property TblStat_MinHgt() As String
            Get
                Return ResourceManager.GetString("TblStat_MinHgt")
            End Get
        End Property
        Friend ReadOnly Property TblStat_MaxHgt() As String
            Get
                Return ResourceManager.GetString("TblStat_MaxHgt")
            End Get
        End Property
        Friend ReadOnly Property TblStat_HeightDist() As String
            Get
                Return ResourceManager.GetString("TblStat_HeightDist")
            End Get
        End Property
        Friend ReadOnly Property TblStat_TotNegSegAct() As String
            Get
                Return ResourceManager.GetString("TblStat_TotNegSegAct")
            End Get
        End Property
        Friend ReadOnly Property TblStat_LenHorSeg() As String
            Get
                Return ResourceManager.GetString("TblStat_LenHorSeg")
            End Get
        End Property
        Friend ReadOnly Property TblStat_TotGrade() As String
            Get
                Return ResourceManager.GetString("TblStat_TotGrade")
            End Get
        End Property
        Friend ReadOnly Property TblStat_TotNegGrade() As String
            Get
                Return ResourceManager.GetString("TblStat_TotNegGrade")
            End Get
        End Property
        Friend ReadOnly Property TblStat_MaxPosGrad() As String
            Get
                Return ResourceManager.GetString("TblStat_MaxPosGrad")
            End Get
        End Property
        Friend ReadOnly Property TblStat_MaxNegGrad() As String
            Get
                Return ResourceManager.GetString("TblStat_MaxNegGrad")
            End Get
        End Property
        ''' <summary>
        ''' The module is Partial and is extended by other files as well, so a property name
        ''' declared here must not repeat one declared in any other part of the module.
        ''' </summary>
        Friend ReadOnly Property TblStat_LenNoData() As String
            Get
                Return ResourceManager.GetString("TblStat_LenNoData")
            End Get
        End Property
    End Module
End Namespace
