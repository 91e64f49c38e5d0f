Namespace My.Resources
    ''' <summary>The texts of the Modify TIN wizard (frmModifyTINWizard); the numbered ones are hidden texts (placeholders).</summary>
    Partial Friend Module Resources
        ''' <summary>
        ''' The key handed to the lookup is the property's own name as a plain string, so the
        ''' compiler does not check it, and a renamed property keeps working only while this string
        ''' still matches a resource entry.
        ''' </summary>
        Friend ReadOnly Property ET_Folder() As String
            Get
                ' GetString without a culture argument uses the thread's current UI culture at the
                ' moment of each read, so this text follows a culture change made while the
                ' program runs.
                Return ResourceManager.GetString("ET_Folder")
            End Get
        End Property
        ''' <summary>
        ''' An entry that is missing for that culture is sought in its parent cultures and then in
        ''' the neutral resources; only when none of them has the key is Nothing returned.
        ''' </summary>
        Friend ReadOnly Property cdl_21620() As String
            Get
                Return ResourceManager.GetString("cdl_21620")
            End Get
        End Property
        Friend ReadOnly Property cdl_21623() As String
            Get
                Return ResourceManager.GetString("cdl_21623")
            End Get
        End Property
        ''' <summary>
        ''' GetString throws InvalidOperationException when the entry under this key holds something
        ''' other than a string.
        ''' </summary>
        Friend ReadOnly Property cdl_21630() As String
            Get
                Return ResourceManager.GetString("cdl_21630")
            End Get
        End Property
        Friend ReadOnly Property cdl_62157() As String
            Get
                Return ResourceManager.GetString("cdl_62157")
            End Get
        End Property
        Friend ReadOnly Property cdl_62201() As String
            Get
                Return ResourceManager.GetString("cdl_62201")
            End Get
        End Property
        ''' <summary>
        ''' With the manager's IgnoreCase left False, as it is by default, the key must match the
        ''' entry's capitalisation exactly.
        ''' </summary>
        Friend ReadOnly Property cdl_62602() As String
            Get
                Return ResourceManager.GetString("cdl_62602")
            End Get
        End Property
        Friend ReadOnly Property cdl_65610() As String
            Get
                Return ResourceManager.GetString("cdl_65610")
            End Get
        End Property
        Friend ReadOnly Property cdl_70201() As String
            Get
                Return ResourceManager.GetString("cdl_70201")
            End Get
        End Property
        Friend ReadOnly Property cdl_70492() As String
            Get
                Return ResourceManager.GetString("cdl_70492")
            End Get
        End Property
        Friend ReadOnly Property cdl_70493() As String
            Get
                Return ResourceManager.GetString("cdl_70493")
            End Get
        End Property
        ''' <summary>
        ''' A missing key gives Nothing, not an empty string; VB's &amp; operator joins Nothing as
        ''' an empty string, but a member call on the result, such as Length, throws
        ''' NullReferenceException.
        ''' </summary>
        Friend ReadOnly Property str43036() As String
            Get
                Return ResourceManager.GetString("str43036")
            End Get
        End Property
        Friend ReadOnly Property str53059() As String
            Get
                Return ResourceManager.GetString("str53059")
            End Get
        End Property
        Friend ReadOnly Property str53736() As String
            Get
                Return ResourceManager.GetString("str53736")
            End Get
        End Property
        Friend ReadOnly Property str53875() As String
            Get
                Return ResourceManager.GetString("str53875")
            End Get
        End Property
        Friend ReadOnly Property str62721() As String
            Get
                Return ResourceManager.GetString("str62721")
            End Get
        End Property
        Friend ReadOnly Property str62723() As String
            Get
                Return ResourceManager.GetString("str62723")
            End Get
        End Property
        ''' <summary>
        ''' Neighbouring keys such as this one and str71485 differ in one digit, and a wrong digit
        ''' here still compiles and silently returns another entry's text or Nothing.
        ''' </summary>
        Friend ReadOnly Property str71484() As String
            Get
                Return ResourceManager.GetString("str71484")
            End Get
        End Property
        Friend ReadOnly Property str71485() As String
            Get
                Return ResourceManager.GetString("str71485")
            End Get
        End Property
        Friend ReadOnly Property str71636() As String
            Get
                Return ResourceManager.GetString("str71636")
            End Get
        End Property
        Friend ReadOnly Property str71637() As String
            Get
                Return ResourceManager.GetString("str71637")
            End Get
        End Property
        Friend ReadOnly Property str71642() As String
            Get
                Return ResourceManager.GetString("str71642")
            End Get
        End Property
        Friend ReadOnly Property str71651() As String
            Get
                Return ResourceManager.GetString("str71651")
            End Get
        End Property
        Friend ReadOnly Property str71702() As String
            Get
                Return ResourceManager.GetString("str71702")
            End Get
        End Property
        ''' <summary>
        ''' Nothing is cached here: every read repeats the lookup in the manager's resource set, so
        ''' a caller that reads the text in a loop pays for that lookup each time.
        ''' </summary>
        Friend ReadOnly Property str90726() As String
            Get
                Return ResourceManager.GetString("str90726")
            End Get
        End Property
        Friend ReadOnly Property str90727() As String
            Get
                Return ResourceManager.GetString("str90727")
            End Get
        End Property
        ''' <summary>
        ''' Friend limits these texts to this assembly; another assembly can reach them only through
        ''' members of this one that pass them on.
        ''' </summary>
        Friend ReadOnly Property str90728() As String
            Get
                Return ResourceManager.GetString("str90728")
            End Get
        End Property
    End Module
End Namespace
