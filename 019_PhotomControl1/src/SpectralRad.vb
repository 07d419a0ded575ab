''' <summary>
''' Converts a colour temperature into three normalised tristimulus fractions by weighting a
''' blackbody spectrum with tabulated response curves. The constructor loads four parallel tables,
''' y, x, z and scot, at indices 1 to 81, one per 5 nm step from 380 nm to 780 nm; index 0 is never
''' used. GetXYFromColorTemp fills in the x and z tails, then sums radiance times each curve over
''' all 81 steps. It divides each sum by their total, so it depends on the tables that New loads
''' before any call can be made.
''' </summary>
Public Class SpectralRad

    ''' <summary>
    ''' Carries the three fractions returned by GetXYFromColorTemp; they are narrowed from Double
    ''' sums to Single, and X + Y + Z equals 1 up to rounding.
    ''' </summary>
    Public Structure Coord
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure

    ''' <summary>
    ''' Arrays declared with upper bound 81 hold 82 entries; only 1 to 81 are filled and read, and
    ''' any entry the constructor leaves unset stays zero.
    ''' </summary>
    Dim y(81) As Double
    Dim x(81) As Double
    Dim z(81) As Double
    Dim scot(81) As Double

    ''' <summary>
    ''' Takes t in kelvins, to match 0.01438 as the radiation constant in metre-kelvins; a t of zero
    ''' makes d infinite, every j zero and g zero, so all three fractions come out NaN.
    ''' </summary>
    Public Function GetXYFromColorTemp(ByVal t As Single) As Coord
        Dim Coord As Coord

        Dim j As Double
        Dim d As Double
        Dim s As Integer
        Dim ccR As Double
        Dim ccG As Double
        Dim ccB As Double
        Dim ratio As Double
        Dim a As Double
        Dim b As Double
        Dim g As Double
        Dim scotsum As Double
        Dim r As Double

        ' Forces z to zero from index 54 on, where the constructor sets no values; because this is
        ' rewritten on every call, repeated calls give identical results.
        For s = 54 To 81
            z(s) = 0
        Next
        ' Fills the x tail from index 65, which the constructor leaves empty, as a fixed multiple
        ' of y; for s = 65, 0.004116 * 2.7689 gives about 0.01140.
        For s = 65 To 81
            x(s) = y(s) * 2.7689
        Next

        ' d / r below is the exponent of Planck's law with r in metres; for t = 6500, d is about
        ' 2.212E-6, and at 555 nm d / r is about 3.99.
        d = 0.01438 / t

        ccR = 0
        ccG = 0
        ccB = 0
        scotsum = 0
        ' Each step adds spectral radiance times the curve value; the constant 5 nm step width
        ' would cancel in the final ratios, so it is never multiplied in.
        For s = 1 To 81
            ' Wavelength in metres: s = 1 gives 380 nm, s = 36 gives 555 nm and s = 81 gives 780
            ' nm.
            r = 375 / 1000000000.0# + (5 / 1000000000.0#) * s
            ' Dividing by r five times gives the 1/λ^5 term; for very large d / r, Math.Exp
            ' overflows to infinity, which makes j zero rather than raising an error.
            j = 1.27244E-19 / r / r / r / r / r / (Math.Exp(d / r) - 1.0#)
            ccG = ccG + y(s) * j
            ccB = ccB + z(s) * j
            ccR = ccR + x(s) * j
            scotsum = scotsum + scot(s) * j
        Next

        a = ccG * 0.00000031831
        b = scotsum * 0.00000079228
        ratio = b / a
        ' g totals all three sums, so each field below is that curve's share of the whole; if t is
        ' negative, every j is negative, and the shares still come out positive.
        g = ccR + ccG + ccB

        Coord.X = ccR / g 'XPct
        Coord.Y = ccG / g 'YPct
        Coord.Z = ccB / g 'ZPct

        Return Coord

    End Function

    ''' <summary>
    ''' Loads the tables at 5 nm steps, with index s standing for 375 + 5s nm; the z table stops at
    ''' 53 and the x table at 64, leaving the higher entries to GetXYFromColorTemp.
    ''' </summary>
    Public Sub New()
        y(1) = 0.00003959
        x(1) = 0.001379
        z(1) = 0.0065
        scot(1) = 0.000589

        y(2) = 0.00006395
        x(2) = 0.002225
        z(2) = 0.0105
        scot(2) = 0.001108

        y(3) = 0.00012
        x(3) = 0.00425
        z(3) = 0.0201
        scot(3) = 0.002209

        y(4) = 0.000216
        x(4) = 0.00765
        z(4) = 0.0362
        scot(4) = 0.00453

        y(5) = 0.000397
        x(5) = 0.01431
        z(5) = 0.0679
        scot(5) = 0.00929

        y(6) = 0.000643
        x(6) = 0.02318
        z(6) = 0.1102
        scot(6) = 0.01852

        y(7) = 0.00121
        x(7) = 0.04352
        z(7) = 0.2074
        scot(7) = 0.03484

        y(8) = 0.00218
        x(8) = 0.07763
        z(8) = 0.3713
        scot(8) = 0.0604

        y(9) = 0.004
        x(9) = 0.1344
        z(9) = 0.6456
        scot(9) = 0.0966

        y(10) = 0.0073
        x(10) = 0.2148
        z(10) = 1.0391
        scot(10) = 0.1436

        y(11) = 0.0116
        x(11) = 0.2839
        z(11) = 1.3858
        scot(11) = 0.1998

        y(12) = 0.0168
        x(12) = 0.3285
        z(12) = 1.623
        scot(12) = 0.2625

        y(13) = 0.023
        x(13) = 0.3483
        z(13) = 1.7471
        scot(13) = 0.3281

        y(14) = 0.0298
        x(14) = 0.3481
        z(14) = 1.7826
        scot(14) = 0.3931

        y(15) = 0.038
        x(15) = 0.3362
        z(15) = 1.7721
        scot(15) = 0.455

        y(16) = 0.048
        x(16) = 0.3187
        z(16) = 1.7441
        scot(16) = 0.513

        y(17) = 0.06
        x(17) = 0.2908
        z(17) = 1.6692
        scot(17) = 0.567

        y(18) = 0.0739
        x(18) = 0.2511
        z(18) = 1.5281
        scot(18) = 0.62

        y(19) = 0.091
        x(19) = 0.1954
        z(19) = 1.2876
        scot(19) = 0.676

        y(20) = 0.1126
        x(20) = 0.1421
        z(20) = 1.0419
        scot(20) = 0.734

        y(21) = 0.139
        x(21) = 0.0956
        z(21) = 0.813
        scot(21) = 0.793

        y(22) = 0.1693
        x(22) = 0.058
        z(22) = 0.6162
        scot(22) = 0.851

        y(23) = 0.208
        x(23) = 0.032
        z(23) = 0.4652
        scot(23) = 0.904

        y(24) = 0.2586
        x(24) = 0.0147
        z(24) = 0.3533
        scot(24) = 0.949

        y(25) = 0.323
        x(25) = 0.0049
        z(25) = 0.272
        scot(25) = 0.982

        y(26) = 0.4073
        x(26) = 0.0024
        z(26) = 0.2123
        scot(26) = 0.998

        y(27) = 0.503
        x(27) = 0.0093
        z(27) = 0.1582
        scot(27) = 0.997

        y(28) = 0.6082
        x(28) = 0.0291
        z(28) = 0.1117
        scot(28) = 0.975

        y(29) = 0.71
        x(29) = 0.0633
        z(29) = 0.0782
        scot(29) = 0.935

        y(30) = 0.7932
        x(30) = 0.1096
        z(30) = 0.0573
        scot(30) = 0.88

        y(31) = 0.862
        x(31) = 0.1655
        z(31) = 0.0422
        scot(31) = 0.811

        y(32) = 0.9149
        x(32) = 0.2257
        z(32) = 0.0298
        scot(32) = 0.733

        y(33) = 0.954
        x(33) = 0.2904
        z(33) = 0.0203
        scot(33) = 0.65

        y(34) = 0.9803
        x(34) = 0.3597
        z(34) = 0.0134
        scot(34) = 0.564

        y(35) = 0.995
        x(35) = 0.4334
        z(35) = 0.0087
        scot(35) = 0.481

        y(36) = 1.0002
        x(36) = 0.5121
        z(36) = 0.0057
        scot(36) = 0.402

        y(37) = 0.995
        x(37) = 0.5945
        z(37) = 0.0039
        scot(37) = 0.3288

        y(38) = 0.9786
        x(38) = 0.6784
        z(38) = 0.0027
        scot(38) = 0.2639

        y(39) = 0.952
        x(39) = 0.7621
        z(39) = 0.0021
        scot(39) = 0.2076

        y(40) = 0.9154
        x(40) = 0.8425
        z(40) = 0.0018
        scot(40) = 0.1602

        y(41) = 0.87
        x(41) = 0.9163
        z(41) = 0.0017
        scot(41) = 0.1212

        y(42) = 0.8163
        x(42) = 0.9786
        z(42) = 0.0014
        scot(42) = 0.0899

        y(43) = 0.757
        x(43) = 1.0263
        z(43) = 0.0011
        scot(43) = 0.0655

        y(44) = 0.6949
        x(44) = 1.0567
        z(44) = 0.001
        scot(44) = 0.0469

        y(45) = 0.631
        x(45) = 1.0622
        z(45) = 0.0008
        scot(45) = 0.03315

        y(46) = 0.5668
        x(46) = 1.0456
        z(46) = 0.0006
        scot(46) = 0.02312

        y(47) = 0.503
        x(47) = 1.0026
        z(47) = 0.00033
        scot(47) = 0.01593

        y(48) = 0.4412
        x(48) = 0.9384
        z(48) = 0.00023
        scot(48) = 0.01008

        y(49) = 0.381
        x(49) = 0.8544
        z(49) = 0.00017
        scot(49) = 0.00737

        y(50) = 0.321
        x(50) = 0.7514
        z(50) = 0.0001
        scot(50) = 0.00497

        y(51) = 0.26499
        x(51) = 0.6424
        z(51) = 0.00004
        scot(51) = 0.003335

        y(52) = 0.21699
        x(52) = 0.5419
        z(52) = 0.00002
        scot(52) = 0.002235

        y(53) = 0.17499
        x(53) = 0.4479
        z(53) = 0.00001
        scot(53) = 0.001497

        ' From this index on, z is never assigned; GetXYFromColorTemp zeroes these entries before
        ' summing.
        y(54) = 0.13823
        x(54) = 0.3608
        scot(54) = 0.001005

        y(55) = 0.107
        x(55) = 0.2835
        scot(55) = 0.000677

        y(56) = 0.08159
        x(56) = 0.2187
        scot(56) = 0.000459

        y(57) = 0.06099
        x(57) = 0.1649
        scot(57) = 0.0003129

        y(58) = 0.04458
        x(58) = 0.1212
        scot(58) = 0.0002146

        y(59) = 0.032
        x(59) = 0.0874
        scot(59) = 0.000148

        y(60) = 0.0232
        x(60) = 0.0636
        scot(60) = 0.0001026

        y(61) = 0.01701
        x(61) = 0.0468
        scot(61) = 0.0000715

        y(62) = 0.01192
        x(62) = 0.0329
        scot(62) = 0.0000501

        y(63) = 0.008209
        x(63) = 0.0227
        scot(63) = 0.00003533
        y(64) = 0.005708
        x(64) = 0.0158
        scot(64) = 0.00002501

        ' From this index on, only y and scot are assigned; x for 65 to 81 is derived from y times
        ' 2.7689 inside GetXYFromColorTemp.
        y(65) = 0.004116
        scot(65) = 0.0000178

        y(66) = 0.002925
        scot(66) = 0.00001273

        y(67) = 0.002095
        scot(67) = 0.00000914

        y(68) = 0.00148
        scot(68) = 0.0000066

        y(69) = 0.001045
        scot(69) = 0.00000478

        y(70) = 0.00072
        scot(70) = 0.000003482

        y(71) = 0.0005
        scot(71) = 0.000002546

        y(72) = 0.00036
        scot(72) = 0.00000187

        y(73) = 0.00025
        scot(73) = 0.000001379

        y(74) = 0.000175
        scot(74) = 0.000001022

        y(75) = 0.00012
        scot(75) = 0.00000076

        y(76) = 0.000083
        scot(76) = 0.000000567

        y(77) = 0.00006
        scot(77) = 0.000000425

        y(78) = 0.000041
        scot(78) = 0.0000003196

        y(79) = 0.00003
        scot(79) = 0.0000002413

        y(80) = 0.000021
        scot(80) = 0.0000001829

        ' Index 81 is the last entry the summing loop reads, at 780 nm.
        y(81) = 0.000014
        scot(81) = 0.000000139

    End Sub

End Class
