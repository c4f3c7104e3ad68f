' Stand-in for the JV-Data record structures of the data service's kit (JVLink_Stluct).
' Only the members that the program reads are here. The record layout is this stand-in's own:
' a record is Shift-JIS text (code page 932) whose fields follow one another with no gap, in the
' order in which SetData below reads them, each with the byte width given there; a record ends
' with CR LF. The first 2 bytes name the record (RA race, SE runner, TK special entry).
' Common head (11 bytes): RecordSpec 2, DataKubun 1, MakeDate Year 4, Month 2, Day 2;
' race id (16 bytes): Year 4, MonthDay 4, JyoCD 2, Kaiji 2, Nichiji 2, RaceNum 2.
' The sample data under stubs/jvdata follows this layout.
Public Module JVLink_Stluct

    ''' <summary>Cuts a record into its fields, one after another, by byte width.</summary>
    Friend Class FieldCutter
        Private ReadOnly Bytes As Byte()
        Private Pos As Integer

        Public Sub New(record As String)
            Bytes = System.Text.Encoding.GetEncoding(932).GetBytes(record)
        End Sub

        Public Function Cut(width As Integer) As String
            Dim s As String = ""
            If Pos < Bytes.Length Then s = System.Text.Encoding.GetEncoding(932).GetString(Bytes, Pos, Math.Min(width, Bytes.Length - Pos))
            Pos += width
            Return s
        End Function

        Public Function Cuts(count As Integer, width As Integer) As String()
            Dim a(count - 1) As String
            For i As Integer = 0 To count - 1
                a(i) = Cut(width)
            Next
            Return a
        End Function
    End Class

    Public Structure YMD
        Public Year As String
        Public Month As String
        Public Day As String

        Friend Sub SetData(c As FieldCutter)
            Year = c.Cut(4) : Month = c.Cut(2) : Day = c.Cut(2)
        End Sub
    End Structure

    Public Structure RECORD_ID
        Public RecordSpec As String
        Public DataKubun As String
        Public MakeDate As YMD

        Friend Sub SetData(c As FieldCutter)
            RecordSpec = c.Cut(2) : DataKubun = c.Cut(1) : MakeDate.SetData(c)
        End Sub
    End Structure

    Public Structure RACE_ID
        Public Year As String
        Public MonthDay As String
        Public JyoCD As String
        Public Kaiji As String
        Public Nichiji As String
        Public RaceNum As String

        Friend Sub SetData(c As FieldCutter)
            Year = c.Cut(4) : MonthDay = c.Cut(4) : JyoCD = c.Cut(2) : Kaiji = c.Cut(2) : Nichiji = c.Cut(2) : RaceNum = c.Cut(2)
        End Sub
    End Structure

    Public Structure RACE_INFO
        Public YoubiCD As String
        Public TokuNum As String
        Public Hondai As String
        Public Fukudai As String
        Public Kakko As String
        Public HondaiEng As String
        Public FukudaiEng As String
        Public KakkoEng As String
        Public Ryakusyo10 As String
        Public Ryakusyo6 As String
        Public Ryakusyo3 As String
        Public Kubun As String
        Public Nkai As String

        Friend Sub SetData(c As FieldCutter)
            YoubiCD = c.Cut(1) : TokuNum = c.Cut(4)
            Hondai = c.Cut(60) : Fukudai = c.Cut(60) : Kakko = c.Cut(60)
            HondaiEng = c.Cut(120) : FukudaiEng = c.Cut(120) : KakkoEng = c.Cut(120)
            Ryakusyo10 = c.Cut(20) : Ryakusyo6 = c.Cut(12) : Ryakusyo3 = c.Cut(6)
            Kubun = c.Cut(1) : Nkai = c.Cut(3)
        End Sub
    End Structure

    Public Structure JYOKEN_INFO
        Public SyubetuCD As String
        Public KigoCD As String
        Public JyuryoCD As String
        Public JyokenCD() As String

        Friend Sub SetData(c As FieldCutter)
            SyubetuCD = c.Cut(2) : KigoCD = c.Cut(3) : JyuryoCD = c.Cut(1) : JyokenCD = c.Cuts(5, 3)
        End Sub
    End Structure

    Public Structure TENKO_BABA_INFO
        Public TenkoCD As String
        Public SibaBabaCD As String
        Public DirtBabaCD As String
    End Structure

    Public Structure CORNER_INFO
        Public Corner As String
        Public Syukaisu As String
        Public Jyuni As String
    End Structure

    Public Structure CHAKUUMA_INFO
        Public KettoNum As String
        Public Bamei As String
    End Structure

    Public Structure TOKUUMA_INFO
        Public Num As String
        Public KettoNum As String
        Public Bamei As String
        Public UmaKigoCD As String
        Public SexCD As String
        Public TozaiCD As String
        Public ChokyosiCode As String
        Public ChokyosiRyakusyo As String
        Public Futan As String
        Public Koryu As String
    End Structure

    ''' <summary>RA: one race, its conditions, prizes, times and corner order.</summary>
    Public Structure JV_RA_RACE
        Public head As RECORD_ID
        Public id As RACE_ID
        Public RaceInfo As RACE_INFO
        Public GradeCD As String
        Public GradeCDBefore As String
        Public JyokenInfo As JYOKEN_INFO
        Public JyokenName As String
        Public Kyori As String
        Public KyoriBefore As String
        Public TrackCD As String
        Public TrackCDBefore As String
        Public CourseKubunCD As String
        Public CourseKubunCDBefore As String
        Public Honsyokin() As String
        Public HonsyokinBefore() As String
        Public Fukasyokin() As String
        Public FukasyokinBefore() As String
        Public HassoTime As String
        Public HassoTimeBefore As String
        Public TorokuTosu As String
        Public SyussoTosu As String
        Public NyusenTosu As String
        Public TenkoBaba As TENKO_BABA_INFO
        Public LapTime() As String
        Public SyogaiMileTime As String
        Public HaronTimeS3 As String
        Public HaronTimeS4 As String
        Public HaronTimeL3 As String
        Public HaronTimeL4 As String
        Public CornerInfo() As CORNER_INFO
        Public RecordUpKubun As String

        Public Sub SetData(record As String)
            Dim c As New FieldCutter(record)
            head.SetData(c) : id.SetData(c) : RaceInfo.SetData(c)
            GradeCD = c.Cut(1) : GradeCDBefore = c.Cut(1)
            JyokenInfo.SetData(c)
            JyokenName = c.Cut(60)
            Kyori = c.Cut(4) : KyoriBefore = c.Cut(4)
            TrackCD = c.Cut(2) : TrackCDBefore = c.Cut(2)
            CourseKubunCD = c.Cut(2) : CourseKubunCDBefore = c.Cut(2)
            Honsyokin = c.Cuts(7, 8) : HonsyokinBefore = c.Cuts(5, 8)
            Fukasyokin = c.Cuts(5, 8) : FukasyokinBefore = c.Cuts(3, 8)
            HassoTime = c.Cut(4) : HassoTimeBefore = c.Cut(4)
            TorokuTosu = c.Cut(2) : SyussoTosu = c.Cut(2) : NyusenTosu = c.Cut(2)
            TenkoBaba.TenkoCD = c.Cut(1) : TenkoBaba.SibaBabaCD = c.Cut(1) : TenkoBaba.DirtBabaCD = c.Cut(1)
            LapTime = c.Cuts(25, 3)
            SyogaiMileTime = c.Cut(4)
            HaronTimeS3 = c.Cut(3) : HaronTimeS4 = c.Cut(3) : HaronTimeL3 = c.Cut(3) : HaronTimeL4 = c.Cut(3)
            ReDim CornerInfo(3)
            For i As Integer = 0 To 3
                CornerInfo(i).Corner = c.Cut(1) : CornerInfo(i).Syukaisu = c.Cut(1) : CornerInfo(i).Jyuni = c.Cut(70)
            Next
            RecordUpKubun = c.Cut(1)
        End Sub
    End Structure

    ''' <summary>SE: one runner of a race and its result.</summary>
    Public Structure JV_SE_RACE_UMA
        Public head As RECORD_ID
        Public id As RACE_ID
        Public Wakuban As String
        Public Umaban As String
        Public KettoNum As String
        Public Bamei As String
        Public UmaKigoCD As String
        Public SexCD As String
        Public HinsyuCD As String
        Public KeiroCD As String
        Public Barei As String
        Public TozaiCD As String
        Public ChokyosiCode As String
        Public ChokyosiRyakusyo As String
        Public BanusiCode As String
        Public BanusiName As String
        Public Fukusyoku As String
        Public reserved1 As String
        Public Futan As String
        Public FutanBefore As String
        Public Blinker As String
        Public reserved2 As String
        Public KisyuCode As String
        Public KisyuCodeBefore As String
        Public KisyuRyakusyo As String
        Public KisyuRyakusyoBefore As String
        Public MinaraiCD As String
        Public MinaraiCDBefore As String
        Public BaTaijyu As String
        Public ZogenFugo As String
        Public ZogenSa As String
        Public IJyoCD As String
        Public NyusenJyuni As String
        Public KakuteiJyuni As String
        Public DochakuKubun As String
        Public DochakuTosu As String
        Public Time As String
        Public ChakusaCD As String
        Public ChakusaCDP As String
        Public ChakusaCDPP As String
        Public Jyuni1c As String
        Public Jyuni2c As String
        Public Jyuni3c As String
        Public Jyuni4c As String
        Public Odds As String
        Public Ninki As String
        Public Honsyokin As String
        Public Fukasyokin As String
        Public reserved3 As String
        Public reserved4 As String
        Public HaronTimeL4 As String
        Public HaronTimeL3 As String
        Public ChakuUmaInfo() As CHAKUUMA_INFO
        Public TimeDiff As String
        Public RecordUpKubun As String
        Public DMKubun As String
        Public DMTime As String
        Public DMGosaP As String
        Public DMGosaM As String
        Public DMJyuni As String
        Public KyakusituKubun As String

        Public Sub SetData(record As String)
            Dim c As New FieldCutter(record)
            head.SetData(c) : id.SetData(c)
            Wakuban = c.Cut(1) : Umaban = c.Cut(2) : KettoNum = c.Cut(10) : Bamei = c.Cut(36)
            UmaKigoCD = c.Cut(2) : SexCD = c.Cut(1) : HinsyuCD = c.Cut(1) : KeiroCD = c.Cut(2) : Barei = c.Cut(2)
            TozaiCD = c.Cut(1) : ChokyosiCode = c.Cut(5) : ChokyosiRyakusyo = c.Cut(8)
            BanusiCode = c.Cut(6) : BanusiName = c.Cut(64) : Fukusyoku = c.Cut(60) : reserved1 = c.Cut(60)
            Futan = c.Cut(3) : FutanBefore = c.Cut(3) : Blinker = c.Cut(1) : reserved2 = c.Cut(1)
            KisyuCode = c.Cut(5) : KisyuCodeBefore = c.Cut(5) : KisyuRyakusyo = c.Cut(8) : KisyuRyakusyoBefore = c.Cut(8)
            MinaraiCD = c.Cut(1) : MinaraiCDBefore = c.Cut(1)
            BaTaijyu = c.Cut(3) : ZogenFugo = c.Cut(1) : ZogenSa = c.Cut(3) : IJyoCD = c.Cut(1)
            NyusenJyuni = c.Cut(2) : KakuteiJyuni = c.Cut(2) : DochakuKubun = c.Cut(1) : DochakuTosu = c.Cut(1)
            Time = c.Cut(4) : ChakusaCD = c.Cut(3) : ChakusaCDP = c.Cut(3) : ChakusaCDPP = c.Cut(3)
            Jyuni1c = c.Cut(2) : Jyuni2c = c.Cut(2) : Jyuni3c = c.Cut(2) : Jyuni4c = c.Cut(2)
            Odds = c.Cut(4) : Ninki = c.Cut(2) : Honsyokin = c.Cut(8) : Fukasyokin = c.Cut(8)
            reserved3 = c.Cut(3) : reserved4 = c.Cut(3) : HaronTimeL4 = c.Cut(3) : HaronTimeL3 = c.Cut(3)
            ReDim ChakuUmaInfo(2)
            For i As Integer = 0 To 2
                ChakuUmaInfo(i).KettoNum = c.Cut(10) : ChakuUmaInfo(i).Bamei = c.Cut(36)
            Next
            TimeDiff = c.Cut(4) : RecordUpKubun = c.Cut(1)
            DMKubun = c.Cut(1) : DMTime = c.Cut(5) : DMGosaP = c.Cut(4) : DMGosaM = c.Cut(4) : DMJyuni = c.Cut(2)
            KyakusituKubun = c.Cut(1)
        End Sub
    End Structure

    ''' <summary>TK: the horses entered for a coming special race (TorokuTosu of them follow).</summary>
    Public Structure JV_TK_TOKUUMA
        Public head As RECORD_ID
        Public id As RACE_ID
        Public RaceInfo As RACE_INFO
        Public GradeCD As String
        Public JyokenInfo As JYOKEN_INFO
        Public Kyori As String
        Public TrackCD As String
        Public CourseKubunCD As String
        Public HandiDate As YMD
        Public TorokuTosu As String
        Public TokuUmaInfo() As TOKUUMA_INFO

        Public Sub SetData(record As String)
            Dim c As New FieldCutter(record)
            head.SetData(c) : id.SetData(c) : RaceInfo.SetData(c)
            GradeCD = c.Cut(1)
            JyokenInfo.SetData(c)
            Kyori = c.Cut(4) : TrackCD = c.Cut(2) : CourseKubunCD = c.Cut(2)
            HandiDate.SetData(c)
            TorokuTosu = c.Cut(3)
            Dim n As Integer = 0
            Integer.TryParse(TorokuTosu, n)
            ' TokuUmaInfo gets as many entries as TorokuTosu says here (one empty entry when it is
            ' 0 or not a number), unlike the kit's structure, whose array always holds the
            ' record's 300 horse slots.
            ReDim TokuUmaInfo(Math.Max(n, 1) - 1)
            For i As Integer = 0 To n - 1
                With TokuUmaInfo(i)
                    .Num = c.Cut(3) : .KettoNum = c.Cut(10) : .Bamei = c.Cut(36) : .UmaKigoCD = c.Cut(2)
                    .SexCD = c.Cut(1) : .TozaiCD = c.Cut(1) : .ChokyosiCode = c.Cut(5) : .ChokyosiRyakusyo = c.Cut(8)
                    .Futan = c.Cut(3) : .Koryu = c.Cut(1)
                End With
            Next
        End Sub
    End Structure

End Module
