' Keeps program-wide licensing and appearance state in public module fields, so all code in the
' program reads and writes one shared copy of each value without passing it around. The evaluation
' monitor and parameter XML get their values when the module initializes, while the other fields
' start as Nothing, False or empty arrays.
Imports Indexer
Namespace Global.Licensing2
Module LicenseConfig
    Public ProductName As String = "PelreTor Indexer"
    ''' <summary>
    ''' The monitor is given its own copy of the product name text rather than ProductName, so
    ''' editing one leaves the other unchanged.
    ''' </summary>
    Public LicenseMonitor As Infralution.Licensing.EvaluationMonitor = New Infralution.Licensing.EvaluationMonitor("PelreTor Indexer")
    Public LicenseParameters As String = "<LicenseParameters><RSAKeyValue><Modulus>saSDLKAa5i+HvGqDOqhgjbHxUPg1uDzAwIZSCf54lqfjJctZnxCQ45OhE2ckc5Npx7r4GsAXcKyr0xkTX5mFByJevQsJ5kZw5Xn6YKfyb58Yh2cvtAQNZKJD/VhJhE+eJk7M8GTl+HxEtcz3tuOWZDyLN4sDL/YPLvZxVvbH8yk=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue><DesignSignature>MWXNnEX2MvhMjSqHC4z/jz4CIM+1pbGlUzTDV0stZ7/U/HldIFpM5UP8Hxi7DxjO7HShpKlQlgbKgx8BIb3D8XDntTGxXjg5rPCBqIgJ90y00wCvaL0G1CO2oGAxMStMRe3FOJq7k1Z1AWsX7l6v0iqZE1R8c5+osJrTtXefBvI=</DesignSignature><RuntimeSignature>JRmmkz6DHQBrjUOA2LOX2Wxu+g02Uo2d11/TJ2o0tRg4kC3TIHhnizHkKQcA+i7WSy8lvuhi8Tt1qjN5UVWY0/Ix2ZvwPrcHJfZSsDkQUMvwopNWgF1Fc1gksRxNRCA7gdxf4cnbJemWV2F/pxy9CJGB9s5AtfinJWjzafBGKqo=</RuntimeSignature><KeyStrength>7</KeyStrength></LicenseParameters>"
    Public LicenseKey As String
    Public SerialNumber As String
    Public LicenseOwner As String
    Public ActivationState As String = Nothing
    Public TrialMessage As String = Nothing
    Public IsActivated As Boolean = False
    Public ExpiryDate As String = Nothing
    ''' <summary>
    ''' Bounds are inclusive upper indices, giving 21 rows by 2 columns.
    ''' </summary>
    Public ProductFeatures(,) As String = New String(20, 1) {}
    ''' <summary>
    ''' Inclusive bounds give 51 rows by 2 columns.
    ''' </summary>
    Public SettingsArray(,) As String = New String(50, 1) {}
    Public PrimaryColor As Color
    Public SecondaryColor As Color
    Public HighlightColor As Color
    ''' <summary>
    ''' Ten slots, indices 0 to 9, each starting as the default empty Color.
    ''' </summary>
    Public PaletteColors As Color() = New Color(9) {}
    Public BorderColor As Color
    Public ColorKey As String
    ''' <summary>
    ''' Starts as a single 1-by-1 cell holding Nothing.
    ''' </summary>
    Public LicenseTable(,) As String = New String(0, 0) {}
    Public ActivationUrl As String
    Public RetryCount As Integer
    Public SupportEmail As String
    Public IsRegistered As Boolean = False
    Public LastError As String = Nothing
End Module
End Namespace
