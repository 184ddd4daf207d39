Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are parallel red, green and blue tables. Entry k of each together forms one colour,
    ''' and every stored value lies between 0 and 1.
    ''' </summary>
    Dim CoRF(), CoGF(), CoBF() As Double
    ''' <summary>
    ''' Highest valid palette index for whichever table was filled last. Code reading CoRF, CoGF and
    ''' CoBF must stop at this bound, because the two routines give different sizes.
    ''' </summary>
    Dim ColorNo As Long

    ''' <summary>
    ''' Fills the 155-entry gradient and lists it. Colours pass through fixed corners, one channel
    ''' changing at a time: index 1 ≈ (0.98, 1, 0), 31 = (0, 1, 0), 62 = (0, 1, 1), 93 = (0, 0, 1),
    ''' 125 = (1, 0, 1) and 155 ≈ (1, 0, 0.012). Calling it replaces any surface palette set before.
    ''' </summary>
    Private Sub Color_Default()
        'グラデーション色をデフォルトに設定
        ColorNo = 155
        ' ReDim gives indices 0 to ColorNo, so 156 slots. Slot 0 stays 0.0 and is never written or
        ' listed, which makes the table 1-based. Without Preserve the earlier contents are
        ' dropped.
        ReDim CoRF(ColorNo)
        ' The three arrays are resized together because every reader indexes CoRF, CoGF and CoBF
        ' with the same k up to ColorNo. If one array kept an earlier size, for example 61 slots
        ' left by Color_Surf, a lookup at k = 100 would throw IndexOutOfRangeException on that
        ' array alone.
        ReDim CoGF(ColorNo)
        ' ReDim creates new arrays rather than resizing in place. Any reference to the old arrays
        ' taken before this point still shows the old palette, not the values written below.
        ReDim CoBF(ColorNo)

        ' Each value is a whole number over 255, e.g. 251/255 ≈ 0.98431 and 240/255 ≈ 0.94118, so
        ' neighbouring entries differ by a few 255ths.
        CoRF(1) = 0.984313725490196
        CoRF(2) = 0.9411764705882353
        CoRF(3) = 0.9098039215686274
        CoRF(4) = 0.8784313725490196
        CoRF(5) = 0.8431372549019608
        CoRF(6) = 0.8117647058823529
        CoRF(7) = 0.7803921568627451
        CoRF(8) = 0.7490196078431373
        CoRF(9) = 0.7137254901960784
        CoRF(10) = 0.6784313725490196
        CoRF(11) = 0.6470588235294118
        CoRF(12) = 0.615686274509804
        CoRF(13) = 0.5882352941176471
        CoRF(14) = 0.5490196078431373
        CoRF(15) = 0.5176470588235295
        CoRF(16) = 0.48627450980392156
        CoRF(17) = 0.4549019607843137
        CoRF(18) = 0.4196078431372549
        CoRF(19) = 0.38823529411764707
        CoRF(20) = 0.3568627450980392
        CoRF(21) = 0.3254901960784314
        CoRF(22) = 0.29411764705882354
        CoRF(23) = 0.25882352941176473
        CoRF(24) = 0.22745098039215686
        CoRF(25) = 0.19607843137254902
        CoRF(26) = 0.15294117647058825
        CoRF(27) = 0.11372549019607843
        CoRF(28) = 0.08627450980392157
        CoRF(29) = 0.054901960784313725
        ' This is the last non-zero red in the fall, at 5/255, so the drop to 0 at index 31 is a
        ' step of only 5.
        CoRF(30) = 0.0196078431372549
        ' Red stays at 0 from here to index 94 while blue rises and then green falls.
        CoRF(31) = 0.0
        CoRF(32) = 0.0
        CoRF(33) = 0.0
        CoRF(34) = 0.0
        CoRF(35) = 0.0
        CoRF(36) = 0.0
        CoRF(37) = 0.0
        CoRF(38) = 0.0
        CoRF(39) = 0.0
        CoRF(40) = 0.0
        CoRF(41) = 0.0
        CoRF(42) = 0.0
        CoRF(43) = 0.0
        CoRF(44) = 0.0
        CoRF(45) = 0.0
        CoRF(46) = 0.0
        CoRF(47) = 0.0
        CoRF(48) = 0.0
        CoRF(49) = 0.0
        CoRF(50) = 0.0
        CoRF(51) = 0.0
        CoRF(52) = 0.0
        CoRF(53) = 0.0
        CoRF(54) = 0.0
        CoRF(55) = 0.0
        CoRF(56) = 0.0
        CoRF(57) = 0.0
        CoRF(58) = 0.0
        CoRF(59) = 0.0
        CoRF(60) = 0.0
        ' Index 94 repeats index 93 as (0, 0, 1), the second place where two neighbouring entries
        ' are identical.
        CoRF(61) = 0.0
        CoRF(62) = 0.0
        CoRF(63) = 0.0
        CoRF(64) = 0.0
        CoRF(65) = 0.0
        CoRF(66) = 0.0
        CoRF(67) = 0.0
        CoRF(68) = 0.0
        CoRF(69) = 0.0
        CoRF(70) = 0.0
        CoRF(71) = 0.0
        CoRF(72) = 0.0
        CoRF(73) = 0.0
        CoRF(74) = 0.0
        CoRF(75) = 0.0
        CoRF(76) = 0.0
        CoRF(77) = 0.0
        CoRF(78) = 0.0
        CoRF(79) = 0.0
        CoRF(80) = 0.0
        CoRF(81) = 0.0
        CoRF(82) = 0.0
        CoRF(83) = 0.0
        CoRF(84) = 0.0
        CoRF(85) = 0.0
        CoRF(86) = 0.0
        CoRF(87) = 0.0
        CoRF(88) = 0.0
        CoRF(89) = 0.0
        CoRF(90) = 0.0
        CoRF(91) = 0.0
        CoRF(92) = 0.0
        CoRF(93) = 0.0
        CoRF(94) = 0.0
        ' Red climbs back from here, reaches 1 at index 125 and holds it to the end.
        CoRF(95) = 0.023529411764705882
        CoRF(96) = 0.054901960784313725
        CoRF(97) = 0.08627450980392157
        CoRF(98) = 0.11764705882352941
        CoRF(99) = 0.1607843137254902
        CoRF(100) = 0.19607843137254902
        CoRF(101) = 0.22745098039215686
        CoRF(102) = 0.25882352941176473
        CoRF(103) = 0.29411764705882354
        CoRF(104) = 0.3254901960784314
        CoRF(105) = 0.3568627450980392
        CoRF(106) = 0.38823529411764707
        CoRF(107) = 0.4235294117647059
        CoRF(108) = 0.4588235294117647
        CoRF(109) = 0.49019607843137253
        CoRF(110) = 0.5215686274509804
        CoRF(111) = 0.5529411764705883
        CoRF(112) = 0.5882352941176471
        CoRF(113) = 0.6196078431372549
        CoRF(114) = 0.6509803921568628
        CoRF(115) = 0.6823529411764706
        CoRF(116) = 0.7137254901960784
        CoRF(117) = 0.7490196078431373
        CoRF(118) = 0.7803921568627451
        CoRF(119) = 0.8117647058823529
        CoRF(120) = 0.8470588235294118
        CoRF(121) = 0.8823529411764706
        CoRF(122) = 0.9137254901960784
        CoRF(123) = 0.9450980392156862
        CoRF(124) = 0.9803921568627451
        ' Red first reaches 1.0 here. Green is 0 and blue is still 1, so index 125 is the (1, 0,
        ' 1) corner where the last stretch begins.
        CoRF(125) = 1.0
        CoRF(126) = 1.0
        CoRF(127) = 1.0
        CoRF(128) = 1.0
        CoRF(129) = 1.0
        CoRF(130) = 1.0
        CoRF(131) = 1.0
        CoRF(132) = 1.0
        CoRF(133) = 1.0
        CoRF(134) = 1.0
        CoRF(135) = 1.0
        CoRF(136) = 1.0
        CoRF(137) = 1.0
        CoRF(138) = 1.0
        CoRF(139) = 1.0
        CoRF(140) = 1.0
        CoRF(141) = 1.0
        CoRF(142) = 1.0
        CoRF(143) = 1.0
        CoRF(144) = 1.0
        CoRF(145) = 1.0
        CoRF(146) = 1.0
        CoRF(147) = 1.0
        CoRF(148) = 1.0
        CoRF(149) = 1.0
        CoRF(150) = 1.0
        CoRF(151) = 1.0
        CoRF(152) = 1.0
        CoRF(153) = 1.0
        CoRF(154) = 1.0
        ' Index 155 is the highest slot that ReDim(155) created. A write or read at 156 throws
        ' IndexOutOfRangeException, so extending the palette means raising ColorNo before the
        ' ReDim calls.
        CoRF(155) = 1.0

        ' Green holds 1 for indices 1 to 62, then falls to 0 by index 93 and stays there.
        CoGF(1) = 1.0
        CoGF(2) = 1.0
        CoGF(3) = 1.0
        CoGF(4) = 1.0
        CoGF(5) = 1.0
        CoGF(6) = 1.0
        CoGF(7) = 1.0
        CoGF(8) = 1.0
        CoGF(9) = 1.0
        CoGF(10) = 1.0
        CoGF(11) = 1.0
        CoGF(12) = 1.0
        CoGF(13) = 1.0
        CoGF(14) = 1.0
        CoGF(15) = 1.0
        CoGF(16) = 1.0
        CoGF(17) = 1.0
        CoGF(18) = 1.0
        CoGF(19) = 1.0
        CoGF(20) = 1.0
        CoGF(21) = 1.0
        CoGF(22) = 1.0
        CoGF(23) = 1.0
        CoGF(24) = 1.0
        CoGF(25) = 1.0
        CoGF(26) = 1.0
        CoGF(27) = 1.0
        CoGF(28) = 1.0
        CoGF(29) = 1.0
        CoGF(30) = 1.0
        CoGF(31) = 1.0
        CoGF(32) = 1.0
        CoGF(33) = 1.0
        CoGF(34) = 1.0
        CoGF(35) = 1.0
        CoGF(36) = 1.0
        CoGF(37) = 1.0
        CoGF(38) = 1.0
        CoGF(39) = 1.0
        CoGF(40) = 1.0
        CoGF(41) = 1.0
        CoGF(42) = 1.0
        CoGF(43) = 1.0
        CoGF(44) = 1.0
        CoGF(45) = 1.0
        CoGF(46) = 1.0
        CoGF(47) = 1.0
        CoGF(48) = 1.0
        CoGF(49) = 1.0
        CoGF(50) = 1.0
        CoGF(51) = 1.0
        CoGF(52) = 1.0
        CoGF(53) = 1.0
        CoGF(54) = 1.0
        CoGF(55) = 1.0
        CoGF(56) = 1.0
        CoGF(57) = 1.0
        CoGF(58) = 1.0
        CoGF(59) = 1.0
        CoGF(60) = 1.0
        CoGF(61) = 1.0
        CoGF(62) = 1.0
        ' Start of the green fall. Blue is already 1, so colours move from (0, 1, 1) toward (0, 0,
        ' 1).
        CoGF(63) = 0.996078431372549
        CoGF(64) = 0.9568627450980393
        CoGF(65) = 0.9254901960784314
        CoGF(66) = 0.8941176470588236
        CoGF(67) = 0.8588235294117647
        CoGF(68) = 0.8235294117647058
        CoGF(69) = 0.792156862745098
        CoGF(70) = 0.7607843137254902
        CoGF(71) = 0.7294117647058823
        CoGF(72) = 0.6941176470588235
        CoGF(73) = 0.6627450980392157
        CoGF(74) = 0.6313725490196078
        ' The plain 0.6 here, and the 0.4 and 0.2 further down, are 153, 102 and 51 over 255. They
        ' use the same scale as the long decimals, only written shorter.
        CoGF(75) = 0.6
        CoGF(76) = 0.5686274509803921
        CoGF(77) = 0.5333333333333333
        CoGF(78) = 0.5019607843137255
        CoGF(79) = 0.47058823529411764
        CoGF(80) = 0.43529411764705883
        CoGF(81) = 0.4
        CoGF(82) = 0.37254901960784315
        ' This is the largest green step, from 95/255 at index 82 to 83/255 here, 12 apart against
        ' the usual 8 or 9.
        CoGF(83) = 0.3254901960784314
        CoGF(84) = 0.2980392156862745
        CoGF(85) = 0.2627450980392157
        CoGF(86) = 0.23137254901960785
        CoGF(87) = 0.2
        CoGF(88) = 0.16862745098039217
        CoGF(89) = 0.13333333333333333
        CoGF(90) = 0.09803921568627451
        CoGF(91) = 0.06666666666666667
        CoGF(92) = 0.03529411764705882
        ' Green reaches 0 here. Red is 0 and blue is 1, so index 93 is the pure (0, 0, 1) corner.
        CoGF(93) = 0.0
        CoGF(94) = 0.0
        CoGF(95) = 0.0
        CoGF(96) = 0.0
        CoGF(97) = 0.0
        CoGF(98) = 0.0
        CoGF(99) = 0.0
        CoGF(100) = 0.0
        CoGF(101) = 0.0
        CoGF(102) = 0.0
        CoGF(103) = 0.0
        CoGF(104) = 0.0
        CoGF(105) = 0.0
        CoGF(106) = 0.0
        CoGF(107) = 0.0
        CoGF(108) = 0.0
        CoGF(109) = 0.0
        CoGF(110) = 0.0
        CoGF(111) = 0.0
        CoGF(112) = 0.0
        CoGF(113) = 0.0
        CoGF(114) = 0.0
        CoGF(115) = 0.0
        CoGF(116) = 0.0
        CoGF(117) = 0.0
        CoGF(118) = 0.0
        CoGF(119) = 0.0
        CoGF(120) = 0.0
        CoGF(121) = 0.0
        CoGF(122) = 0.0
        CoGF(123) = 0.0
        CoGF(124) = 0.0
        CoGF(125) = 0.0
        CoGF(126) = 0.0
        CoGF(127) = 0.0
        CoGF(128) = 0.0
        CoGF(129) = 0.0
        CoGF(130) = 0.0
        CoGF(131) = 0.0
        CoGF(132) = 0.0
        CoGF(133) = 0.0
        CoGF(134) = 0.0
        CoGF(135) = 0.0
        CoGF(136) = 0.0
        CoGF(137) = 0.0
        CoGF(138) = 0.0
        CoGF(139) = 0.0
        CoGF(140) = 0.0
        CoGF(141) = 0.0
        CoGF(142) = 0.0
        CoGF(143) = 0.0
        CoGF(144) = 0.0
        CoGF(145) = 0.0
        CoGF(146) = 0.0
        CoGF(147) = 0.0
        CoGF(148) = 0.0
        CoGF(149) = 0.0
        CoGF(150) = 0.0
        CoGF(151) = 0.0
        CoGF(152) = 0.0
        CoGF(153) = 0.0
        CoGF(154) = 0.0
        CoGF(155) = 0.0

        ' Blue is 0 for indices 1 to 32, so the first stretch changes red only.
        CoBF(1) = 0.0
        CoBF(2) = 0.0
        CoBF(3) = 0.0
        CoBF(4) = 0.0
        CoBF(5) = 0.0
        CoBF(6) = 0.0
        CoBF(7) = 0.0
        CoBF(8) = 0.0
        CoBF(9) = 0.0
        CoBF(10) = 0.0
        CoBF(11) = 0.0
        CoBF(12) = 0.0
        CoBF(13) = 0.0
        CoBF(14) = 0.0
        CoBF(15) = 0.0
        CoBF(16) = 0.0
        CoBF(17) = 0.0
        CoBF(18) = 0.0
        CoBF(19) = 0.0
        CoBF(20) = 0.0
        CoBF(21) = 0.0
        CoBF(22) = 0.0
        CoBF(23) = 0.0
        CoBF(24) = 0.0
        CoBF(25) = 0.0
        CoBF(26) = 0.0
        CoBF(27) = 0.0
        CoBF(28) = 0.0
        CoBF(29) = 0.0
        CoBF(30) = 0.0
        CoBF(31) = 0.0
        CoBF(32) = 0.0
        ' Blue rises over indices 33 to 62 while red is 0 and green is 1.
        CoBF(33) = 0.0392156862745098
        CoBF(34) = 0.07058823529411765
        CoBF(35) = 0.10196078431372549
        CoBF(36) = 0.13333333333333333
        CoBF(37) = 0.16862745098039217
        CoBF(38) = 0.2
        CoBF(39) = 0.23137254901960785
        CoBF(40) = 0.2627450980392157
        CoBF(41) = 0.2980392156862745
        CoBF(42) = 0.34509803921568627
        CoBF(43) = 0.37254901960784315
        CoBF(44) = 0.403921568627451
        CoBF(45) = 0.4392156862745098
        CoBF(46) = 0.47058823529411764
        CoBF(47) = 0.5019607843137255
        CoBF(48) = 0.5333333333333333
        CoBF(49) = 0.5686274509803921
        CoBF(50) = 0.6039215686274509
        CoBF(51) = 0.6352941176470588
        CoBF(52) = 0.6666666666666666
        CoBF(53) = 0.6980392156862745
        CoBF(54) = 0.7333333333333333
        CoBF(55) = 0.7647058823529411
        CoBF(56) = 0.796078431372549
        CoBF(57) = 0.8274509803921568
        CoBF(58) = 0.8627450980392157
        CoBF(59) = 0.8941176470588236
        CoBF(60) = 0.9254901960784314
        CoBF(61) = 0.9568627450980393
        ' Blue reaches 1.0 at the same index where green is still 1. It then stays at 1.0 through
        ' index 125, so both the green fall and the red rise happen over full blue.
        CoBF(62) = 1.0
        CoBF(63) = 1.0
        CoBF(64) = 1.0
        CoBF(65) = 1.0
        CoBF(66) = 1.0
        CoBF(67) = 1.0
        CoBF(68) = 1.0
        CoBF(69) = 1.0
        CoBF(70) = 1.0
        CoBF(71) = 1.0
        CoBF(72) = 1.0
        CoBF(73) = 1.0
        CoBF(74) = 1.0
        CoBF(75) = 1.0
        CoBF(76) = 1.0
        CoBF(77) = 1.0
        CoBF(78) = 1.0
        CoBF(79) = 1.0
        CoBF(80) = 1.0
        CoBF(81) = 1.0
        CoBF(82) = 1.0
        CoBF(83) = 1.0
        CoBF(84) = 1.0
        CoBF(85) = 1.0
        CoBF(86) = 1.0
        CoBF(87) = 1.0
        CoBF(88) = 1.0
        CoBF(89) = 1.0
        CoBF(90) = 1.0
        CoBF(91) = 1.0
        CoBF(92) = 1.0
        CoBF(93) = 1.0
        CoBF(94) = 1.0
        CoBF(95) = 1.0
        CoBF(96) = 1.0
        CoBF(97) = 1.0
        CoBF(98) = 1.0
        CoBF(99) = 1.0
        CoBF(100) = 1.0
        CoBF(101) = 1.0
        CoBF(102) = 1.0
        CoBF(103) = 1.0
        CoBF(104) = 1.0
        CoBF(105) = 1.0
        CoBF(106) = 1.0
        CoBF(107) = 1.0
        CoBF(108) = 1.0
        CoBF(109) = 1.0
        CoBF(110) = 1.0
        CoBF(111) = 1.0
        CoBF(112) = 1.0
        CoBF(113) = 1.0
        CoBF(114) = 1.0
        CoBF(115) = 1.0
        CoBF(116) = 1.0
        CoBF(117) = 1.0
        CoBF(118) = 1.0
        CoBF(119) = 1.0
        CoBF(120) = 1.0
        CoBF(121) = 1.0
        CoBF(122) = 1.0
        CoBF(123) = 1.0
        CoBF(124) = 1.0
        CoBF(125) = 1.0
        ' Blue falls from here to about 0.012 at index 155 while red is 1 and green is 0, so the
        ' last stretch moves from (1, 0, 1) toward (1, 0, 0).
        CoBF(126) = 0.9725490196078431
        CoBF(127) = 0.9372549019607843
        CoBF(128) = 0.9058823529411765
        CoBF(129) = 0.8784313725490196
        CoBF(130) = 0.8392156862745098
        CoBF(131) = 0.807843137254902
        CoBF(132) = 0.7764705882352941
        CoBF(133) = 0.7450980392156863
        CoBF(134) = 0.7098039215686275
        CoBF(135) = 0.6784313725490196
        CoBF(136) = 0.6470588235294118
        CoBF(137) = 0.615686274509804
        CoBF(138) = 0.5843137254901961
        CoBF(139) = 0.5490196078431373
        CoBF(140) = 0.5098039215686274
        CoBF(141) = 0.4745098039215686
        CoBF(142) = 0.44313725490196076
        CoBF(143) = 0.403921568627451
        CoBF(144) = 0.3764705882352941
        CoBF(145) = 0.34509803921568627
        CoBF(146) = 0.3137254901960784
        CoBF(147) = 0.2784313725490196
        CoBF(148) = 0.24313725490196078
        CoBF(149) = 0.21176470588235294
        CoBF(150) = 0.1803921568627451
        CoBF(151) = 0.14901960784313725
        CoBF(152) = 0.11372549019607843
        CoBF(153) = 0.08235294117647059
        CoBF(154) = 0.050980392156862744
        ' The final blue is 3/255, so the last gradient colour is (1, 0, 3/255) and never reaches
        ' pure red.
        CoBF(155) = 0.011764705882352941

        ' The three list boxes are appended in step, so row k in each shows one colour's
        ' components only if they held equal counts beforehand. Nothing here clears them, so a
        ' later call adds ColorNo more rows after those already listed.
        For i = 1 To ColorNo
            ' Items.Add stores the Double as an object, and the box shows it through ToString. If
            ' a box held 155 rows before this call, entry k lands at zero-based row 154 + k.
            ListBox2.Items.Add(CoRF(i))
            ListBox3.Items.Add(CoGF(i))
            ListBox4.Items.Add(CoBF(i))
        Next
    End Sub

    '----------------------------
    'サーフェイスの色をデフォルトに設定

    Private Sub Color_Surf()
        ' Fills the 60-entry surface palette into the same arrays, replacing the gradient. ColorNo
        ' becomes 60, so indices above 60 no longer exist after this call.
        ColorNo = 60
        ' Same 1-based layout as the gradient: 61 slots, with slot 0 left at 0.0 and never listed.
        ReDim CoRF(ColorNo)
        ReDim CoGF(ColorNo)
        ReDim CoBF(ColorNo)
        ' Each line sets red, green and blue of one index together. The 1 / 3 here equals 85/255,
        ' in the same 255ths as every other entry.
        CoRF(1) = 1 / 3 : CoGF(1) = 0.996078431372549 : CoBF(1) = 0.13725490196078433
        CoRF(2) = 0.35294117647058826 : CoGF(2) = 0.996078431372549 : CoBF(2) = 0.1568627450980392
        CoRF(3) = 0.37254901960784315 : CoGF(3) = 0.996078431372549 : CoBF(3) = 0.1843137254901961
        CoRF(4) = 0.39215686274509803 : CoGF(4) = 0.996078431372549 : CoBF(4) = 0.21176470588235294
        CoRF(5) = 0.4117647058823529 : CoGF(5) = 0.996078431372549 : CoBF(5) = 0.23921568627450981
        CoRF(6) = 0.43137254901960786 : CoGF(6) = 0.996078431372549 : CoBF(6) = 0.26666666666666666
        CoRF(7) = 0.45098039215686275 : CoGF(7) = 0.996078431372549 : CoBF(7) = 0.2901960784313726
        ' Green slips from 254/255 to 252/255 here and stays near 1 for the first 26 entries.
        ' Meanwhile, red climbs from 85/255 and blue from 35/255.
        CoRF(8) = 0.47058823529411764 : CoGF(8) = 0.9882352941176471 : CoBF(8) = 0.3137254901960784
        CoRF(9) = 0.49019607843137253 : CoGF(9) = 0.9882352941176471 : CoBF(9) = 0.35294117647058826
        CoRF(10) = 0.5215686274509804 : CoGF(10) = 0.9882352941176471 : CoBF(10) = 0.39215686274509803
        CoRF(11) = 0.5490196078431373 : CoGF(11) = 0.9882352941176471 : CoBF(11) = 0.4196078431372549
        CoRF(12) = 0.5764705882352941 : CoGF(12) = 0.9882352941176471 : CoBF(12) = 0.45098039215686275
        CoRF(13) = 0.6 : CoGF(13) = 0.984313725490196 : CoBF(13) = 0.47843137254901963
        CoRF(14) = 0.6274509803921569 : CoGF(14) = 0.9803921568627451 : CoBF(14) = 0.5098039215686274
        CoRF(15) = 0.6509803921568628 : CoGF(15) = 0.9803921568627451 : CoBF(15) = 0.5490196078431373
        CoRF(16) = 0.6745098039215687 : CoGF(16) = 0.9803921568627451 : CoBF(16) = 0.5882352941176471
        CoRF(17) = 0.7058823529411765 : CoGF(17) = 0.9803921568627451 : CoBF(17) = 0.6274509803921569
        CoRF(18) = 0.7372549019607844 : CoGF(18) = 0.9803921568627451 : CoBF(18) = 0.6666666666666666
        CoRF(19) = 0.7607843137254902 : CoGF(19) = 0.9803921568627451 : CoBF(19) = 0.7058823529411765
        CoRF(20) = 0.7843137254901961 : CoGF(20) = 0.9803921568627451 : CoBF(20) = 0.7450980392156863
        CoRF(21) = 0.807843137254902 : CoGF(21) = 0.9803921568627451 : CoBF(21) = 0.7607843137254902
        CoRF(22) = 0.8313725490196079 : CoGF(22) = 0.9803921568627451 : CoBF(22) = 0.7725490196078432
        CoRF(23) = 0.8549019607843137 : CoGF(23) = 0.9803921568627451 : CoBF(23) = 0.7843137254901961
        CoRF(24) = 0.8784313725490196 : CoGF(24) = 0.9803921568627451 : CoBF(24) = 0.796078431372549
        CoRF(25) = 0.9019607843137255 : CoGF(25) = 0.9803921568627451 : CoBF(25) = 0.807843137254902
        ' Blue peaks at 210/255 at this index. From index 27 it falls while red is still rising,
        ' so the two stop moving together before the lightest entry.
        CoRF(26) = 0.9215686274509803 : CoGF(26) = 0.9803921568627451 : CoBF(26) = 0.8235294117647058
        CoRF(27) = 0.9372549019607843 : CoGF(27) = 0.9725490196078431 : CoBF(27) = 0.8156862745098039
        CoRF(28) = 0.9490196078431372 : CoGF(28) = 0.9686274509803922 : CoBF(28) = 0.807843137254902
        CoRF(29) = 0.9607843137254902 : CoGF(29) = 0.9647058823529412 : CoBF(29) = 0.803921568627451
        CoRF(30) = 0.9725490196078431 : CoGF(30) = 0.9568627450980393 : CoBF(30) = 0.796078431372549
        CoRF(31) = 0.9882352941176471 : CoGF(31) = 0.9490196078431372 : CoBF(31) = 0.788235294117647
        ' Lightest point of the palette, about (1, 0.94, 0.78). Up to here red and blue mostly
        ' rise from (0.33, 1, 0.14); after it green and blue fall.
        CoRF(32) = 1 : CoGF(32) = 0.9411764705882353 : CoBF(32) = 0.7843137254901961
        CoRF(33) = 1 : CoGF(33) = 0.9215686274509803 : CoBF(33) = 0.7254901960784313
        CoRF(34) = 0.996078431372549 : CoGF(34) = 0.8901960784313725 : CoBF(34) = 0.6666666666666666
        CoRF(35) = 0.9921568627450981 : CoGF(35) = 0.8627450980392157 : CoBF(35) = 0.6078431372549019
        CoRF(36) = 0.9882352941176471 : CoGF(36) = 0.8392156862745098 : CoBF(36) = 0.5490196078431373
        CoRF(37) = 0.984313725490196 : CoGF(37) = 0.8117647058823529 : CoBF(37) = 0.5098039215686274
        CoRF(38) = 0.9803921568627451 : CoGF(38) = 0.7843137254901961 : CoBF(38) = 0.47058823529411764
        CoRF(39) = 0.9764705882352941 : CoGF(39) = 0.7647058823529411 : CoBF(39) = 0.43137254901960786
        CoRF(40) = 0.9725490196078431 : CoGF(40) = 0.7450980392156863 : CoBF(40) = 0.39215686274509803
        ' Red repeats 248/255 at indices 40 and 41, and again at 42 and 43, while green and blue
        ' keep falling. No two whole entries are equal, but single channels can stay flat between
        ' neighbours.
        CoRF(41) = 0.9725490196078431 : CoGF(41) = 0.7254901960784313 : CoBF(41) = 0.35294117647058826
        CoRF(42) = 0.9686274509803922 : CoGF(42) = 0.7058823529411765 : CoBF(42) = 0.3137254901960784
        CoRF(43) = 0.9686274509803922 : CoGF(43) = 0.6862745098039216 : CoBF(43) = 0.27450980392156865
        ' Blue holds at 60/255 for indices 44 and 45, and later at 56/255 for 48 and 49, so its
        ' fall flattens in the second half.
        CoRF(44) = 0.9647058823529412 : CoGF(44) = 0.6666666666666666 : CoBF(44) = 0.23529411764705882
        CoRF(45) = 0.9607843137254902 : CoGF(45) = 0.6509803921568628 : CoBF(45) = 0.23529411764705882
        CoRF(46) = 0.9568627450980393 : CoGF(46) = 0.6352941176470588 : CoBF(46) = 0.22745098039215686
        CoRF(47) = 0.9529411764705882 : CoGF(47) = 0.6196078431372549 : CoBF(47) = 0.2235294117647059
        CoRF(48) = 0.9490196078431372 : CoGF(48) = 0.6039215686274509 : CoBF(48) = 0.2196078431372549
        CoRF(49) = 0.9450980392156862 : CoGF(49) = 0.5882352941176471 : CoBF(49) = 0.2196078431372549
        CoRF(50) = 0.9411764705882353 : CoGF(50) = 0.5686274509803921 : CoBF(50) = 0.21568627450980393
        CoRF(51) = 0.9294117647058824 : CoGF(51) = 0.5450980392156862 : CoBF(51) = 0.21176470588235294
        CoRF(52) = 0.9215686274509803 : CoGF(52) = 0.5176470588235295 : CoBF(52) = 0.20392156862745098
        CoRF(53) = 0.9098039215686274 : CoGF(53) = 0.49411764705882355 : CoBF(53) = 0.19607843137254902
        CoRF(54) = 0.9019607843137255 : CoGF(54) = 0.4745098039215686 : CoBF(54) = 0.1843137254901961
        CoRF(55) = 0.8901960784313725 : CoGF(55) = 0.4549019607843137 : CoBF(55) = 0.1803921568627451
        CoRF(56) = 0.8823529411764706 : CoGF(56) = 0.43137254901960786 : CoBF(56) = 0.17647058823529413
        CoRF(57) = 0.8705882352941177 : CoGF(57) = 0.4196078431372549 : CoBF(57) = 0.16862745098039217
        ' Red bottoms out at 220/255 here, then rises to 225/255 at index 59 and 230/255 at index
        ' 60. Red is therefore not monotonic across the last rows.
        CoRF(58) = 0.8627450980392157 : CoGF(58) = 0.4117647058823529 : CoBF(58) = 0.1568627450980392
        CoRF(59) = 0.8823529411764706 : CoGF(59) = 0.4 : CoBF(59) = 0.1450980392156863
        ' Last entry is about (0.90, 0.39, 0.13), which ends the palette.
        CoRF(60) = 0.9019607843137255 : CoGF(60) = 0.38823529411764707 : CoBF(60) = 0.13333333333333333

        ' Lists the 60 entries the same way as the gradient, appended after whatever the list
        ' boxes already hold.
        For i = 1 To ColorNo
            ' Each box gets one row per index in the same order, so matching rows across the three
            ' boxes stay aligned only if the boxes started with equal counts.
            ListBox2.Items.Add(CoRF(i))
            ListBox3.Items.Add(CoGF(i))
            ListBox4.Items.Add(CoBF(i))
        Next

    End Sub

End Class
