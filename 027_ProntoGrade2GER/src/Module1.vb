' Holds the shared state for the partial Module1: character-set constants, numbered Short
' constants, and many String, Integer, Short and Object variables that the module's other parts
' read and write. Members marked Public can also be reached from outside the module.
Imports Pronto
Partial Module Module1
#Region " Variables "

    Public Const k As Short = 0
    Const gs = "ABCDEFGHIJKLMNOPQRSTUVWXYZŽ™š"
    ''' <summary>
    ''' The 21 lowercase consonants of the Latin alphabet.
    ''' </summary>
    Const Mitlaut = "bcdfghjklmnpqrstvwxyz"
    Dim zzg As Object
    Dim amain As String, al As String, af As String, abcd As String, aa As String, _
      a As String, ab As String, ad As String, _
      aj As String, alt As String, an As String, _
      atrenn As String, ase As String, apunkt As String, _
      ar As String, asi As String, _
      atrest As String, awort As String, awindow As String, _
      atrick As String, atrennrest As String, atrennz As String, av As String, _
      aword As String, az As String, _
      lst As String, back As String, fertigwort As String, _
      merkdirmala As String, sign As String, ohne As String

    Dim one As String, tmp As String, rest As String, vw As String
    Public x As Integer
    Dim x0 As Integer, xm As Integer, y As Integer, ym As Integer
    ''' <summary>
    ''' These are declared without As, so each is typed Object.
    ''' </summary>
    Public dg, datout, datin, datLst, datTmp, ezg
    Public fertig As Short
    Dim nummer, holeworte, gleich, hartkomma, klammerauf As Object
    ''' <summary>
    ''' In VB.NET, i shares the trailing As Integer with seekpt, while pgz is Object.
    ''' </summary>
    Dim pgz As Object, i, seekpt As Integer
    Public Testbetrieb As Short
    Public trick As Object, tmpfehlt As Object, teil As Object, taus
    Public tf As Object, trenn As Object, tx As Object
    Dim we As Object, words As Object
    ''' <summary>
    ''' xa and xich are Short, xlof is Integer, and yt, yae and yy are Short.
    ''' </summary>
    Dim xa, xich As Short, xlof As Integer, yt, yae, yy As Short
    Public inpfile As String


    ''' <summary>
    ''' Lowercase consonants without s, followed by symbols and digits.
    ''' </summary>
    Const kons = "bcdfghjklmnpqrtvwxyz{}$:#457"
    ''' <summary>
    ''' Consecutive Short values from 1 (ka) to 11 (kk).
    ''' </summary>
    Const ka As Short = 1, kb As Short = 2, kc As Short = 3, kd As Short = 4, _
      ke As Short = 5, kf As Short = 6, kg As Short = 7, kh As Short = 8, _
      ki As Short = 9, kj As Short = 10, kk As Short = 11
#End Region

End Module
