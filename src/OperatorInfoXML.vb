''' <summary>
''' Wraps the first row of the first table in OperatorInfo.xml. Construction throws when the file,
''' the table or the row is missing.
''' </summary>
Public Class OperatorInfoXML
    ''' <summary>
    ''' Full path of the file, made from the given folder plus \OperatorInfo.xml. Save overwrites
    ''' this same file.
    ''' </summary>
    Private opInfo_XMLPath As String
    ''' <summary>
    ''' Holds everything ReadXml loaded, so Save writes back any tables and columns this class does
    ''' not expose along with its own sixteen.
    ''' </summary>
    Private opInfo_ds As DataSet
    ''' <summary>
    ''' opInfo_dr is the same row that the constructor and Save reach as Tables(0).Rows(0).
    ''' </summary>
    Private opInfo_dr As DataRow
    ''' <summary>
    ''' These fields are the only state the properties touch. A setter changes nothing in the
    ''' DataSet until Save copies the fields into the row.
    ''' </summary>
    Private myCallsign As String = ""
    Private myName As String = ""
    Private myCity As String = ""
    Private myState As String = ""
    Private myCounty As String = ""
    Private myGrid As String = ""
    Private myEmail As String = ""
    Private myWebsite As String = ""
    Private myIOTA As String = ""
    Private myCQZ As String = ""
    Private myITUZ As String = ""
    Private myQSL_VIA As String = ""
    Private myEPC As String = ""
    Private myTenX As String = ""
    Private myQRZUserName As String = ""
    Private myQRZPassword As String = ""
    Property Callsign() As String
        Get
            Return myCallsign
        End Get
        Set(ByVal value As String)
            myCallsign = value
        End Set
    End Property
    ''' <summary>
    ''' Maps to column name. The other properties whose columns differ by more than case are
    ''' EmailAddress to email, WebAddress to web, QSL_VIA to qslvia, EPC to epcnr and TenX to
    ''' tentennr.
    ''' </summary>
    Property opName() As String
        Get
            Return myName
        End Get
        Set(ByVal value As String)
            myName = value
        End Set
    End Property
    Property City() As String
        Get
            Return myCity
        End Get
        Set(ByVal value As String)
            myCity = value
        End Set
    End Property
    Property State() As String
        Get
            Return myState
        End Get
        Set(ByVal value As String)
            myState = value
        End Set
    End Property
    Property County() As String
        Get
            Return myCounty
        End Get
        Set(ByVal value As String)
            myCounty = value
        End Set
    End Property
    Property Grid() As String
        Get
            Return myGrid
        End Get
        Set(ByVal value As String)
            myGrid = value
        End Set
    End Property
    Property EmailAddress() As String
        Get
            Return myEmail
        End Get
        Set(ByVal value As String)
            myEmail = value
        End Set
    End Property
    Property WebAddress() As String
        Get
            Return myWebsite
        End Get
        Set(ByVal value As String)
            myWebsite = value
        End Set
    End Property
    Property IOTA() As String
        Get
            Return myIOTA
        End Get
        Set(ByVal value As String)
            myIOTA = value
        End Set
    End Property
    Property CQZ() As String
        Get
            Return myCQZ
        End Get
        Set(ByVal value As String)
            myCQZ = value
        End Set
    End Property
    Property ITUZ() As String
        Get
            Return myITUZ
        End Get
        Set(ByVal value As String)
            myITUZ = value
        End Set
    End Property
    Property QSL_VIA() As String
        Get
            Return myQSL_VIA
        End Get
        Set(ByVal value As String)
            myQSL_VIA = value
        End Set
    End Property
    Property EPC() As String
        Get
            Return myEPC
        End Get
        Set(ByVal value As String)
            myEPC = value
        End Set
    End Property
    Property TenX() As String
        Get
            Return myTenX
        End Get
        Set(ByVal value As String)
            myTenX = value
        End Set
    End Property
    Property QRZUserName() As String
        Get
            Return myQRZUserName
        End Get
        Set(ByVal value As String)
            myQRZUserName = value
        End Set
    End Property


    Property QRZPassword() As String
        Get
            Return myQRZPassword
        End Get
        Set(ByVal value As String)
            myQRZPassword = value
        End Set
    End Property


    ''' <summary>
    ''' Copies every field into its column of the first row and then writes the whole DataSet. All
    ''' sixteen columns must exist, because assigning to a missing column name throws before
    ''' WriteXml and leaves the file unchanged. The constructor instead falls back to defaults.
    ''' </summary>
    Sub Save()
        opInfo_ds.Tables(0).Rows(0).Item("callsign") = myCallsign
        opInfo_ds.Tables(0).Rows(0).Item("name") = myName
        opInfo_ds.Tables(0).Rows(0).Item("city") = myCity
        opInfo_ds.Tables(0).Rows(0).Item("state") = myState
        opInfo_ds.Tables(0).Rows(0).Item("county") = myCounty
        opInfo_ds.Tables(0).Rows(0).Item("grid") = myGrid
        opInfo_ds.Tables(0).Rows(0).Item("email") = myEmail
        opInfo_ds.Tables(0).Rows(0).Item("web") = myWebsite
        opInfo_ds.Tables(0).Rows(0).Item("iota") = myIOTA
        opInfo_ds.Tables(0).Rows(0).Item("cqz") = myCQZ
        opInfo_ds.Tables(0).Rows(0).Item("ituz") = myITUZ
        opInfo_ds.Tables(0).Rows(0).Item("qslvia") = myQSL_VIA
        opInfo_ds.Tables(0).Rows(0).Item("epcnr") = myEPC
        opInfo_ds.Tables(0).Rows(0).Item("tentennr") = myTenX
        opInfo_ds.Tables(0).Rows(0).Item("qrzusername") = myQRZUserName
        opInfo_ds.Tables(0).Rows(0).Item("qrzpassword") = myQRZPassword
        ' WriteSchema embeds the table's schema in the file, so the next ReadXml rebuilds the same
        ' table and column definitions.
        opInfo_ds.WriteXml(opInfo_XMLPath, XmlWriteMode.WriteSchema)
    End Sub


    ''' <summary>
    ''' xmlPath is a folder, not a file. Only the per-column reads below are guarded; the file read
    ''' and the row lookup are not.
    ''' </summary>
    Public Sub New(ByVal xmlPath As String)
        ' The caller passes folder paths without a trailing separator, such as ...\Airlink
        ' Express\Old, which gives ...\Airlink Express\Old\OperatorInfo.xml.
        opInfo_XMLPath = xmlPath + "\OperatorInfo.xml"
        opInfo_ds = New DataSet
        ' When the file carries an embedded schema, as files written by Save do, ReadXml takes the
        ' table and column definitions from it.
        opInfo_ds.ReadXml(opInfo_XMLPath)
        opInfo_dr = opInfo_ds.Tables(0).Rows(0)
        ' Each column has its own Try, so a missing column replaces only that field with its
        ' default. For example, a file without grid loads Grid as MyGrid while Callsign still
        ' comes from the file.
        Try
            ' ToString turns a DBNull cell into an empty string, so a column that exists but holds
            ' no value gives an empty string rather than the default.
            myCallsign = opInfo_dr("callsign").ToString
        Catch ex As Exception
            ' MY0CAL is used only when reading the callsign column throws, not when the column is
            ' empty.
            myCallsign = "MY0CAL"
        End Try

        Try
            myName = opInfo_dr("name").ToString
        Catch ex As Exception
            myName = "MyName"
        End Try

        Try
            myCity = opInfo_dr("city").ToString
        Catch ex As Exception
            myCity = "MyCity"
        End Try

        Try
            myState = opInfo_dr("state").ToString
        Catch ex As Exception
            myState = "MyState"
        End Try

        Try
            myCounty = opInfo_dr("county").ToString
        Catch ex As Exception
            myCounty = "MyCounty"
        End Try

        Try
            myGrid = opInfo_dr("grid").ToString
        Catch ex As Exception
            myGrid = "MyGrid"
        End Try

        Try
            myEmail = opInfo_dr("email").ToString
        Catch ex As Exception
            myEmail = "MyEmail"
        End Try

        Try
            myWebsite = opInfo_dr("web").ToString
        Catch ex As Exception
            myWebsite = "MyWebSite"
        End Try

        Try
            myIOTA = opInfo_ds.Tables(0).Rows(0).Item("iota").ToString
        Catch ex As Exception
            myIOTA = "MyIOTA"
        End Try

        Try
            myCQZ = opInfo_ds.Tables(0).Rows(0).Item("cqz").ToString
        Catch ex As Exception
            ' ZN and ITU are the zone fallbacks, used only when the cqz or ituz column is absent.
            myCQZ = "ZN"
        End Try

        Try
            myITUZ = opInfo_ds.Tables(0).Rows(0).Item("ituz").ToString
        Catch ex As Exception
            myITUZ = "ITU"
        End Try

        Try
            myQSL_VIA = opInfo_ds.Tables(0).Rows(0).Item("qslvia").ToString
        Catch ex As Exception
            myQSL_VIA = "QSL VIA"
        End Try

        Try
            myEPC = opInfo_ds.Tables(0).Rows(0).Item("epcnr").ToString
        Catch ex As Exception
            myEPC = "MyEPC"
        End Try

        Try
            myTenX = opInfo_ds.Tables(0).Rows(0).Item("tentennr").ToString
        Catch ex As Exception
            myTenX = "MyTenX"
        End Try

        Try
            ' Defaults travel. When the Old file lacks qrzusername, the converter copies username
            ' from this object into the live file's qrzusername cell on Save.
            myQRZUserName = opInfo_ds.Tables(0).Rows(0).Item("qrzusername").ToString
        Catch ex As Exception
            myQRZUserName = "username"
        End Try

        Try
            myQRZPassword = opInfo_ds.Tables(0).Rows(0).Item("qrzpassword").ToString
        Catch ex As Exception
            myQRZPassword = "QRZ_PASSWORD_PLACEHOLDER"
        End Try
    End Sub
End Class
