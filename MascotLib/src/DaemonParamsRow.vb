Imports MascotDataAccess

''' <summary>
''' One saved search-parameter set. Every setter follows the same pattern: store the typed value,
''' replace the DaemonDataField under its column key with the matching type, and mark the row dirty.
''' Any assignment, even of an unchanged value, causes the row to be sent on Update.
''' </summary>
Public Class DaemonParamsRow
    Inherits MascotDataAccess.DaemonDataRecord
    ''' <summary>
    ''' Strings start as Nothing rather than empty, and numeric and date fields are Nullable. An
    ''' untouched property therefore reads as Nothing.
    ''' </summary>
    Private m_parameter_set_label As String = Nothing
    ''' <summary>
    ''' Each backing field is written only by its own setter, and each getter returns that field
    ''' rather than the DaemonDataField stored under the key. The two stay in step only while all
    ''' changes go through these properties.
    ''' </summary>
    Private m_COM As String = Nothing
    ''' <summary>
    ''' Nullable(Of Single) keeps an unset value apart from 0, because HasValue stays False until
    ''' the setter runs with a value. A Single holds about seven significant digits, so a value such
    ''' as 0.1 is stored as the nearest Single, not exactly.
    ''' </summary>
    Private m_SEG As Nullable(Of Single) = Nothing
    Private m_TOL As Nullable(Of Single) = Nothing
    Private m_TOLU As String = Nothing
    Private m_ITOL As Nullable(Of Single) = Nothing
    Private m_ITOLU As String = Nothing
    ''' <summary>
    ''' PFA is held as Nullable(Of Integer), so unlike the Single fields it carries no fraction, and
    ''' its setter tags it eInteger.
    ''' </summary>
    Private m_PFA As Nullable(Of Integer) = Nothing
    ''' <summary>
    ''' The fields from m_DB down to m_ML_ADAPTER_PARAM mix String and Nullable types, and each
    ''' setter passes the matching eDaemonDataFieldType. Changing a field's type here therefore also
    ''' means changing the tag in its setter.
    ''' </summary>
    Private m_DB As String = Nothing
    Private m_MODS As String = Nothing
    Private m_MASS As String = Nothing
    Private m_CLE As String = Nothing
    Private m_SEARCH As String = Nothing
    Private m_USERNAME As String = Nothing
    Private m_USEREMAIL As String = Nothing
    Private m_CHARGE As String = Nothing
    Private m_REPORT As Nullable(Of Integer) = Nothing
    Private m_OVERVIEW As String = Nothing
    Private m_FORMAT As String = Nothing
    Private m_IT_MODS As String = Nothing
    Private m_PRECURSOR As Nullable(Of Single) = Nothing
    Private m_TAXONOMY As String = Nothing
    Private m_REPTYPE As String = Nothing
    Private m_ICAT As String = Nothing
    Private m_INSTRUMENT As String = Nothing
    Private m_QUANTITATION As String = Nothing
    Private m_PEP_ISOTOPE_ERROR As Nullable(Of Integer) = Nothing
    Private m_DECOY As String = Nothing
    Private m_ERRORTOLERANT As String = Nothing
    ''' <summary>
    ''' TARGET_FDR_PERCENT is held as a String and tagged eString, so no numeric parsing or range
    ''' check happens here. Text such as "1.5" is stored exactly as given.
    ''' </summary>
    Private m_TARGET_FDR_PERCENT As String = Nothing
    Private m_CROSSLINKING As String = Nothing
    Private m_ET_CLASSIFICATIONS As String = Nothing
    Private m_PERCOLATE As String = Nothing
    Private m_ML_ADAPTER_PARAM As String = Nothing
    ''' <summary>
    ''' msm_user_name and msm_group_name are separate from USERNAME. Each has its own backing field
    ''' and key, so setting one leaves the others unchanged.
    ''' </summary>
    Private m_msm_user_name As String = Nothing
    Private m_msm_group_name As String = Nothing
    Private m_mascot_server As String = Nothing
    ''' <summary>
    ''' last_modified is the only Date field in this class and the only one tagged eDate.
    ''' </summary>
    Private m_last_modified As Nullable(Of Date) = Nothing

    Public Property parameter_set_label() As String
        Get
            Return m_parameter_set_label
        End Get
        Set(ByVal Value As String)
            m_parameter_set_label = Value
            ' Each key repeats the property name, except the two msm_ properties. Renaming a
            ' property does not change its key unless this string is changed too.
            MyBase.Field("parameter_set_label") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            ' Nothing in this class sets Dirty back to False. Code that fills a row through these
            ' setters must clear Dirty afterwards, as DaemonFileTable.CreateDaemonFile does for
            ' file rows, or the row still reads as dirty.
            Dirty = True
        End Set

    End Property

    Public Property COM() As String
        Get
            Return m_COM
        End Get
        Set(ByVal Value As String)
            m_COM = Value
            ' The setter assigns a New DaemonDataField instead of changing the existing one, so a
            ' reference to the old field held elsewhere keeps the old value. The backing field is
            ' written first, so if the DaemonDataField constructor threw, the getter would return
            ' the new value while the stored field and Dirty were left as they were.
            MyBase.Field("COM") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    ''' <summary>
    ''' Float fields are held as Nullable(Of Single) and tagged FLOAT_TYPE. Assigning Nothing still
    ''' replaces the field and marks the row dirty.
    ''' </summary>
    Public Property SEG() As Nullable(Of Single)
        Get
            ' An untouched SEG returns a Nullable with no value. Callers must check HasValue
            ' before reading .Value, which throws InvalidOperationException when there is no
            ' value.
            Return m_SEG
        End Get
        Set(ByVal Value As Nullable(Of Single))
            m_SEG = Value
            ' The new field carries the eSingle tag whether or not Value holds a number.
            MyBase.Field("SEG") = New DaemonDataField(Value, eDaemonDataFieldType.eSingle)
            Dirty = True
        End Set

    End Property

    ''' <summary>
    ''' TOL and TOLU are separate fields. Setting one leaves the other as it was.
    ''' </summary>
    Public Property TOL() As Nullable(Of Single)
        Get
            Return m_TOL
        End Get
        Set(ByVal Value As Nullable(Of Single))
            m_TOL = Value
            MyBase.Field("TOL") = New DaemonDataField(Value, eDaemonDataFieldType.eSingle)
            Dirty = True
        End Set

    End Property

    Public Property TOLU() As String
        Get
            Return m_TOLU
        End Get
        Set(ByVal Value As String)
            ' TOLU accepts any text, including Nothing, and nothing here ties it to TOL. A row can
            ' hold a TOL with no TOLU, or the reverse.
            m_TOLU = Value
            MyBase.Field("TOLU") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    ''' <summary>
    ''' ITOL and ITOLU form a second numeric and text pair like TOL and TOLU. Setting one leaves the
    ''' other as it was.
    ''' </summary>
    Public Property ITOL() As Nullable(Of Single)
        Get
            Return m_ITOL
        End Get
        Set(ByVal Value As Nullable(Of Single))
            m_ITOL = Value
            MyBase.Field("ITOL") = New DaemonDataField(Value, eDaemonDataFieldType.eSingle)
            Dirty = True
        End Set

    End Property

    Public Property ITOLU() As String
        Get
            Return m_ITOLU
        End Get
        Set(ByVal Value As String)
            m_ITOLU = Value
            MyBase.Field("ITOLU") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    ''' <summary>
    ''' Integer fields are tagged INT_TYPE. Assigning Nothing still replaces the field and marks the
    ''' row dirty.
    ''' </summary>
    Public Property PFA() As Nullable(Of Integer)
        Get
            Return m_PFA
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_PFA = Value
            ' A plain Integer such as 5 converts implicitly to Nullable(Of Integer) with HasValue
            ' True, and PFA then reads back as 5.
            MyBase.Field("PFA") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set

    End Property

    Public Property DB() As String
        Get
            Return m_DB
        End Get
        Set(ByVal Value As String)
            m_DB = Value
            ' The getter returns the stored reference, so an empty string and Nothing stay
            ' distinct here. However, VB's = operator treats Nothing as an empty string, so
            ' callers that need to tell an unset DB from an empty one should test with Is Nothing.
            MyBase.Field("DB") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property MODS() As String
        Get
            Return m_MODS
        End Get
        Set(ByVal Value As String)
            m_MODS = Value
            MyBase.Field("MODS") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property MASS() As String
        Get
            Return m_MASS
        End Get
        Set(ByVal Value As String)
            m_MASS = Value
            MyBase.Field("MASS") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property CLE() As String
        Get
            Return m_CLE
        End Get
        Set(ByVal Value As String)
            m_CLE = Value
            MyBase.Field("CLE") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property SEARCH() As String
        Get
            Return m_SEARCH
        End Get
        Set(ByVal Value As String)
            m_SEARCH = Value
            MyBase.Field("SEARCH") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property USERNAME() As String
        Get
            Return m_USERNAME
        End Get
        Set(ByVal Value As String)
            m_USERNAME = Value
            ' USERNAME and msm_user_name are written under different keys, USERNAME and
            ' msuser_name. Both can be set on one row, and each is held as its own field.
            MyBase.Field("USERNAME") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property USEREMAIL() As String
        Get
            Return m_USEREMAIL
        End Get
        Set(ByVal Value As String)
            m_USEREMAIL = Value
            MyBase.Field("USEREMAIL") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property CHARGE() As String
        Get
            Return m_CHARGE
        End Get
        Set(ByVal Value As String)
            m_CHARGE = Value
            MyBase.Field("CHARGE") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    ''' <summary>
    ''' Assigning 0 to REPORT sets HasValue True, which differs from the unset state, where REPORT
    ''' returns a Nullable with no value.
    ''' </summary>
    Public Property REPORT() As Nullable(Of Integer)
        Get
            Return m_REPORT
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            m_REPORT = Value
            MyBase.Field("REPORT") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set

    End Property

    Public Property OVERVIEW() As String
        Get
            Return m_OVERVIEW
        End Get
        Set(ByVal Value As String)
            m_OVERVIEW = Value
            MyBase.Field("OVERVIEW") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property FORMAT() As String
        Get
            Return m_FORMAT
        End Get
        Set(ByVal Value As String)
            m_FORMAT = Value
            MyBase.Field("FORMAT") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property IT_MODS() As String
        Get
            Return m_IT_MODS
        End Get
        Set(ByVal Value As String)
            m_IT_MODS = Value
            MyBase.Field("IT_MODS") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    ''' <summary>
    ''' PRECURSOR is one of the four Single fields, with SEG, TOL and ITOL, and like them it is
    ''' tagged eSingle.
    ''' </summary>
    Public Property PRECURSOR() As Nullable(Of Single)
        Get
            Return m_PRECURSOR
        End Get
        Set(ByVal Value As Nullable(Of Single))
            m_PRECURSOR = Value
            MyBase.Field("PRECURSOR") = New DaemonDataField(Value, eDaemonDataFieldType.eSingle)
            Dirty = True
        End Set

    End Property

    Public Property TAXONOMY() As String
        Get
            Return m_TAXONOMY
        End Get
        Set(ByVal Value As String)
            m_TAXONOMY = Value
            MyBase.Field("TAXONOMY") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property REPTYPE() As String
        Get
            Return m_REPTYPE
        End Get
        Set(ByVal Value As String)
            m_REPTYPE = Value
            MyBase.Field("REPTYPE") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property ICAT() As String
        Get
            Return m_ICAT
        End Get
        Set(ByVal Value As String)
            m_ICAT = Value
            MyBase.Field("ICAT") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property INSTRUMENT() As String
        Get
            Return m_INSTRUMENT
        End Get
        Set(ByVal Value As String)
            m_INSTRUMENT = Value
            MyBase.Field("INSTRUMENT") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property QUANTITATION() As String
        Get
            Return m_QUANTITATION
        End Get
        Set(ByVal Value As String)
            m_QUANTITATION = Value
            MyBase.Field("QUANTITATION") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property PEP_ISOTOPE_ERROR() As Nullable(Of Integer)
        Get
            Return m_PEP_ISOTOPE_ERROR
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            ' PEP_ISOTOPE_ERROR is the third integer field, after PFA and REPORT. A negative value
            ' is stored unchanged, since the setter does no range test.
            m_PEP_ISOTOPE_ERROR = Value
            MyBase.Field("PEP_ISOTOPE_ERROR") = New DaemonDataField(Value, eDaemonDataFieldType.eInteger)
            Dirty = True
        End Set

    End Property

    Public Property DECOY() As String
        Get
            Return m_DECOY
        End Get
        Set(ByVal Value As String)
            ' DECOY, ERRORTOLERANT and PERCOLATE are plain Strings with no list of allowed values
            ' here, so any assigned text is stored as given.
            m_DECOY = Value
            MyBase.Field("DECOY") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property ERRORTOLERANT() As String
        Get
            Return m_ERRORTOLERANT
        End Get
        Set(ByVal Value As String)
            m_ERRORTOLERANT = Value
            MyBase.Field("ERRORTOLERANT") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property TARGET_FDR_PERCENT() As String
        Get
            Return m_TARGET_FDR_PERCENT
        End Get
        Set(ByVal Value As String)
            m_TARGET_FDR_PERCENT = Value
            MyBase.Field("TARGET_FDR_PERCENT") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property CROSSLINKING() As String
        Get
            Return m_CROSSLINKING
        End Get
        Set(ByVal Value As String)
            m_CROSSLINKING = Value
            MyBase.Field("CROSSLINKING") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property ET_CLASSIFICATIONS() As String
        Get
            Return m_ET_CLASSIFICATIONS
        End Get
        Set(ByVal Value As String)
            m_ET_CLASSIFICATIONS = Value
            MyBase.Field("ET_CLASSIFICATIONS") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property PERCOLATE() As String
        Get
            Return m_PERCOLATE
        End Get
        Set(ByVal Value As String)
            m_PERCOLATE = Value
            MyBase.Field("PERCOLATE") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property ML_ADAPTER_PARAM() As String
        Get
            Return m_ML_ADAPTER_PARAM
        End Get
        Set(ByVal Value As String)
            m_ML_ADAPTER_PARAM = Value
            MyBase.Field("ML_ADAPTER_PARAM") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property msm_user_name() As String
        Get
            Return m_msm_user_name
        End Get
        Set(ByVal Value As String)
            m_msm_user_name = Value
            ' The key here is msuser_name, not the property name. Code that reads fields by key
            ' must use msuser_name.
            MyBase.Field("msuser_name") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property
    Public Property msm_group_name() As String
        Get
            Return m_msm_group_name
        End Get
        Set(ByVal Value As String)
            m_msm_group_name = Value
            ' Likewise, the key is msgroup_name, not the property name.
            MyBase.Field("msgroup_name") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property mascot_server() As String
        Get
            Return m_mascot_server
        End Get
        Set(ByVal Value As String)
            m_mascot_server = Value
            MyBase.Field("mascot_server") = New DaemonDataField(Value, eDaemonDataFieldType.eString)
            Dirty = True
        End Set

    End Property

    Public Property last_modified() As Nullable(Of Date)
        Get
            ' Nothing in this class stamps the time, so last_modified stays Nothing until a caller
            ' assigns it, and the getter returns exactly the last value assigned.
            Return m_last_modified
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_last_modified = Value
            ' Setting last_modified marks the row dirty on its own, so stamping it alone is enough
            ' for Update to send the row.
            MyBase.Field("last_modified") = New DaemonDataField(Value, eDaemonDataFieldType.eDate)
            Dirty = True
        End Set

    End Property

End Class
