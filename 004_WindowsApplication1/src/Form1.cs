#pragma warning disable 1591

using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace WindowsApplication1
{
    public partial class Form1 : global::System.Windows.Forms.Form
    {
        /// <summary>
        /// The simplest form of the pattern: the getter returns the backing field and the setter
        /// stores the value, with no events involved. MethodImplOptions.Synchronized on the setter
        /// makes the runtime lock the form instance for the duration of the set. The getter takes
        /// no lock.
        /// </summary>
        internal virtual global::System.Windows.Forms.Label Zmin2L { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Zmin2L; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Zmin2L = value; }
        internal virtual global::System.Windows.Forms.Label Ymin2L { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Ymin2L; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Ymin2L = value; }
        internal virtual global::System.Windows.Forms.Label Xmin2L { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Xmin2L; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Xmin2L = value; }
        /// <summary>
        /// Unsubscribing with a freshly created delegate works because C# delegates compare equal
        /// when they share the same target object and method. The new EventHandler(Button15_Click)
        /// built here therefore matches the one added on an earlier assignment. Worked case:
        /// assigning button A and then button B removes the handler from A and adds it to B, so A's
        /// Click no longer reaches this form.
        /// </summary>
        internal virtual global::System.Windows.Forms.Button Button15 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Button15; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(Button15_Click); if (this._Button15 != null) { this._Button15.Click -= value2; } this._Button15 = value; if (this._Button15 != null) { this._Button15.Click += value2; } } }
        /// <summary>
        /// The same swap pattern with a MouseEventHandler, subscribed to MouseMove instead of
        /// Click. Assigning null detaches the handler from the previous tab page and leaves the
        /// field null, because the second null check then skips the subscription.
        /// </summary>
        internal virtual global::System.Windows.Forms.TabPage TabPage4 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._TabPage4; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { MouseEventHandler value2 = new MouseEventHandler(TabPage4_MouseMove); if (this._TabPage4 != null) { this._TabPage4.MouseMove -= value2; } this._TabPage4 = value; if (this._TabPage4 != null) { this._TabPage4.MouseMove += value2; } } }
        /// <summary>
        /// Holds its tab page with no event subscription, so assigning a new page only replaces the
        /// stored reference.
        /// </summary>
        internal virtual global::System.Windows.Forms.TabPage TabPage3 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._TabPage3; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._TabPage3 = value; }
        internal virtual global::System.Windows.Forms.GroupBox GroupBox8 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GroupBox8; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._GroupBox8 = value; }
        /// <summary>
        /// Only KeyPress is wired here; TextChanged is not subscribed for this text box. Any
        /// reaction to text changes must come from somewhere other than this setter.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox EDtT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._EDtT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(EDtT_KeyPress); if (this._EDtT != null) { this._EDtT.KeyPress -= value2; } this._EDtT = value; if (this._EDtT != null) { this._EDtT.KeyPress += value2; } } }
        /// <summary>
        /// Two handlers are built up front and both are removed from the old text box before the
        /// field changes. Removing only one would leave the other firing on a control the form no
        /// longer holds. Re-assigning the same text box removes both and adds both back, leaving
        /// exactly one subscription of each.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox DtT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._DtT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(DtT_KeyPress); EventHandler value3 = new EventHandler(DtT_TextChanged); if (this._DtT != null) { this._DtT.KeyPress -= value2; this._DtT.TextChanged -= value3; } this._DtT = value; if (this._DtT != null) { this._DtT.KeyPress += value2; this._DtT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.Label Label9 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label9; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label9 = value; }
        internal virtual global::System.Windows.Forms.Label Label8 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label8; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label8 = value; }
        internal virtual global::System.Windows.Forms.GroupBox GroupBox7 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GroupBox7; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._GroupBox7 = value; }
        /// <summary>
        /// A check box stored without a CheckedChanged subscription, so toggling it raises nothing
        /// through this property. Any code that needs its state must read Checked directly.
        /// </summary>
        internal virtual global::System.Windows.Forms.CheckBox BackCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._BackCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._BackCk = value; }
        /// <summary>
        /// CheckedChanged is routed to the method with the _1 suffix. Renaming or deleting that
        /// method breaks this setter at compile time, since the delegate is created from it by
        /// name.
        /// </summary>
        internal virtual global::System.Windows.Forms.CheckBox GridS3Ck { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GridS3Ck; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(GridS3Ck_CheckedChanged_1); if (this._GridS3Ck != null) { this._GridS3Ck.CheckedChanged -= value2; } this._GridS3Ck = value; if (this._GridS3Ck != null) { this._GridS3Ck.CheckedChanged += value2; } } }
        internal virtual global::System.Windows.Forms.CheckBox GridLineCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GridLineCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(GridLineCk_CheckedChanged_1); if (this._GridLineCk != null) { this._GridLineCk.CheckedChanged -= value2; } this._GridLineCk = value; if (this._GridLineCk != null) { this._GridLineCk.CheckedChanged += value2; } } }
        internal virtual global::System.Windows.Forms.CheckBox PointColorCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._PointColorCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(PointColorCk_CheckedChanged); if (this._PointColorCk != null) { this._PointColorCk.CheckedChanged -= value2; } this._PointColorCk = value; if (this._PointColorCk != null) { this._PointColorCk.CheckedChanged += value2; } } }
        internal virtual global::System.Windows.Forms.GroupBox GroupBox6 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GroupBox6; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._GroupBox6 = value; }
        /// <summary>
        /// The same single-handler swap for a check box. Because the property is virtual, a derived
        /// class that overrides it without calling this setter would store the control without any
        /// CheckedChanged subscription.
        /// </summary>
        internal virtual global::System.Windows.Forms.CheckBox DanmenCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._DanmenCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(DanmenCk_CheckedChanged_1); if (this._DanmenCk != null) { this._DanmenCk.CheckedChanged -= value2; } this._DanmenCk = value; if (this._DanmenCk != null) { this._DanmenCk.CheckedChanged += value2; } } }
        internal virtual global::System.Windows.Forms.CheckBox ConCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._ConCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(ConCk_CheckedChanged_1); if (this._ConCk != null) { this._ConCk.CheckedChanged -= value2; } this._ConCk = value; if (this._ConCk != null) { this._ConCk.CheckedChanged += value2; } } }
        /// <summary>
        /// KeyPress and TextChanged are paired for this text box, and the removal order mirrors the
        /// addition order. Both are inside the same null check, so a null old value skips removal
        /// entirely instead of throwing.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox DanmenT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._DanmenT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(DanmenT_KeyPress); EventHandler value3 = new EventHandler(DanmenT_TextChanged); if (this._DanmenT != null) { this._DanmenT.KeyPress -= value2; this._DanmenT.TextChanged -= value3; } this._DanmenT = value; if (this._DanmenT != null) { this._DanmenT.KeyPress += value2; this._DanmenT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.Label CountL { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._CountL; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._CountL = value; }
        /// <summary>
        /// Each of the three radio buttons (this one and the two below) gets its own CheckedChanged
        /// handler. Within one group a single click raises CheckedChanged on both the button being
        /// cleared and the button being set, so two of these handlers can run for one click.
        /// </summary>
        internal virtual global::System.Windows.Forms.RadioButton ZOP { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._ZOP; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(ZOP_CheckedChanged_1); if (this._ZOP != null) { this._ZOP.CheckedChanged -= value2; } this._ZOP = value; if (this._ZOP != null) { this._ZOP.CheckedChanged += value2; } } }
        internal virtual global::System.Windows.Forms.RadioButton YOP { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._YOP; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(YOP_CheckedChanged_1); if (this._YOP != null) { this._YOP.CheckedChanged -= value2; } this._YOP = value; if (this._YOP != null) { this._YOP.CheckedChanged += value2; } } }
        internal virtual global::System.Windows.Forms.RadioButton XOP { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._XOP; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(XOP_CheckedChanged_1); if (this._XOP != null) { this._XOP.CheckedChanged -= value2; } this._XOP = value; if (this._XOP != null) { this._XOP.CheckedChanged += value2; } } }
        /// <summary>
        /// Plain label storage; labels here carry no subscriptions, so replacing one only changes
        /// which instance the form refers to.
        /// </summary>
        internal virtual global::System.Windows.Forms.Label maxL { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._maxL; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._maxL = value; }
        internal virtual global::System.Windows.Forms.Label Label5 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label5; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label5 = value; }
        internal virtual global::System.Windows.Forms.Label minL { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._minL; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._minL = value; }
        internal virtual global::System.Windows.Forms.GroupBox GroupBox5 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GroupBox5; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._GroupBox5 = value; }
        /// <summary>
        /// KeyPress is the only event wired for this text box, in contrast to the check box below,
        /// which subscribes CheckedChanged.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox TouchiVT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._TouchiVT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(TouchiVT_KeyPress); if (this._TouchiVT != null) { this._TouchiVT.KeyPress -= value2; } this._TouchiVT = value; if (this._TouchiVT != null) { this._TouchiVT.KeyPress += value2; } } }
        /// <summary>
        /// CheckedChanged goes to the _1-suffixed handler. The setter holds the instance lock while
        /// swapping, so a concurrent set of another synchronized property on this form waits until
        /// this one finishes.
        /// </summary>
        internal virtual global::System.Windows.Forms.CheckBox TouchiVC { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._TouchiVC; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(TouchiVC_CheckedChanged_1); if (this._TouchiVC != null) { this._TouchiVC.CheckedChanged -= value2; } this._TouchiVC = value; if (this._TouchiVC != null) { this._TouchiVC.CheckedChanged += value2; } } }
        /// <summary>
        /// Only TextChanged is subscribed here, with no KeyPress handler, so keystrokes in this box
        /// are not intercepted through this property.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox ParcentT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._ParcentT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(ParcentT_TextChanged_1); if (this._ParcentT != null) { this._ParcentT.TextChanged -= value2; } this._ParcentT = value; if (this._ParcentT != null) { this._ParcentT.TextChanged += value2; } } }
        internal virtual global::System.Windows.Forms.CheckBox ToumeiCK { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._ToumeiCK; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(ToumeiCK_CheckedChanged_1); if (this._ToumeiCK != null) { this._ToumeiCK.CheckedChanged -= value2; } this._ToumeiCK = value; if (this._ToumeiCK != null) { this._ToumeiCK.CheckedChanged += value2; } } }
        /// <summary>
        /// Like the next two check boxes, this one is stored without any event subscription.
        /// </summary>
        internal virtual global::System.Windows.Forms.CheckBox ZGridCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._ZGridCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._ZGridCk = value; }
        internal virtual global::System.Windows.Forms.CheckBox YGridCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._YGridCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._YGridCk = value; }
        internal virtual global::System.Windows.Forms.CheckBox XGridCk { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._XGridCk; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._XGridCk = value; }
        /// <summary>
        /// Click on this button runs the _1-suffixed handler. The delegate is created anew on every
        /// assignment, even null, but that allocation has no effect beyond the subscribe and
        /// unsubscribe calls it feeds.
        /// </summary>
        internal virtual global::System.Windows.Forms.Button Button6 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Button6; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(Button6_Click_1); if (this._Button6 != null) { this._Button6.Click -= value2; } this._Button6 = value; if (this._Button6 != null) { this._Button6.Click += value2; } } }
        internal virtual global::System.Windows.Forms.Label EndL { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._EndL; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._EndL = value; }
        /// <summary>
        /// KeyPress and TextChanged are both wired, with TextChanged bound to the _1-suffixed
        /// method. The same two-handler pattern repeats for the next two text boxes.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox IntervalT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._IntervalT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(IntervalT_KeyPress); EventHandler value3 = new EventHandler(IntervalT_TextChanged_1); if (this._IntervalT != null) { this._IntervalT.KeyPress -= value2; this._IntervalT.TextChanged -= value3; } this._IntervalT = value; if (this._IntervalT != null) { this._IntervalT.KeyPress += value2; this._IntervalT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.TextBox FaceNT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._FaceNT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(FaceNT_KeyPress); EventHandler value3 = new EventHandler(FaceNT_TextChanged_1); if (this._FaceNT != null) { this._FaceNT.KeyPress -= value2; this._FaceNT.TextChanged -= value3; } this._FaceNT = value; if (this._FaceNT != null) { this._FaceNT.KeyPress += value2; this._FaceNT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.TextBox StartT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._StartT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(StartT_KeyPress); EventHandler value3 = new EventHandler(StartT_TextChanged_1); if (this._StartT != null) { this._StartT.KeyPress -= value2; this._StartT.TextChanged -= value3; } this._StartT = value; if (this._StartT != null) { this._StartT.KeyPress += value2; this._StartT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.Label Label6 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label6; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label6 = value; }
        internal virtual global::System.Windows.Forms.Label Fmax2L { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Fmax2L; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Fmax2L = value; }
        internal virtual global::System.Windows.Forms.Label Fmin2L { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Fmin2L; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Fmin2L = value; }
        internal virtual global::System.Windows.Forms.Label Label2 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label2; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label2 = value; }
        /// <summary>
        /// A group box subscribed to MouseClick through a MouseEventHandler. MouseClick is raised
        /// only for clicks on the group box's own surface, so clicks that land on a child control
        /// placed inside it are not seen by this handler.
        /// </summary>
        internal virtual global::System.Windows.Forms.GroupBox GroupBox10 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._GroupBox10; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { MouseEventHandler value2 = new MouseEventHandler(GroupBox10_MouseClick); if (this._GroupBox10 != null) { this._GroupBox10.MouseClick -= value2; } this._GroupBox10 = value; if (this._GroupBox10 != null) { this._GroupBox10.MouseClick += value2; } } }
        internal virtual global::System.Windows.Forms.Label Label11 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label11; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label11 = value; }
        internal virtual global::System.Windows.Forms.Label Label12 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label12; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label12 = value; }
        /// <summary>
        /// This text box gets both KeyPress and TextChanged, unlike the two Greek-named boxes
        /// below, which subscribe KeyPress alone.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox RT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._RT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(RT_KeyPress); EventHandler value3 = new EventHandler(RT_TextChanged); if (this._RT != null) { this._RT.KeyPress -= value2; this._RT.TextChanged -= value3; } this._RT = value; if (this._RT != null) { this._RT.KeyPress += value2; this._RT.TextChanged += value3; } } }
        /// <summary>
        /// The property name is a valid C# identifier because C# allows Unicode letters such as φ
        /// in names. The backing field and handler follow the same naming, and only KeyPress is
        /// wired.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox φT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._φT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(φT_KeyPress); if (this._φT != null) { this._φT.KeyPress -= value2; } this._φT = value; if (this._φT != null) { this._φT.KeyPress += value2; } } }
        /// <summary>
        /// Mirrors the property above: KeyPress only, swapped from the old text box to the new one
        /// under the instance lock.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox θT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._θT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(θT_KeyPress); if (this._θT != null) { this._θT.KeyPress -= value2; } this._θT = value; if (this._θT != null) { this._θT.KeyPress += value2; } } }
        internal virtual global::System.Windows.Forms.Label RL { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._RL; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._RL = value; }
        internal virtual global::System.Windows.Forms.Button Button16 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Button16; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { EventHandler value2 = new EventHandler(Button16_Click); if (this._Button16 != null) { this._Button16.Click -= value2; } this._Button16 = value; if (this._Button16 != null) { this._Button16.Click += value2; } } }
        /// <summary>
        /// This and the next two text boxes each carry their own KeyPress and TextChanged handler
        /// pair. Keeping them separate lets each box be reassigned on its own without touching the
        /// others' subscriptions.
        /// </summary>
        internal virtual global::System.Windows.Forms.TextBox ZDT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._ZDT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(ZDT_KeyPress); EventHandler value3 = new EventHandler(ZDT_TextChanged); if (this._ZDT != null) { this._ZDT.KeyPress -= value2; this._ZDT.TextChanged -= value3; } this._ZDT = value; if (this._ZDT != null) { this._ZDT.KeyPress += value2; this._ZDT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.TextBox YDT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._YDT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(YDT_KeyPress); EventHandler value3 = new EventHandler(YDT_TextChanged); if (this._YDT != null) { this._YDT.KeyPress -= value2; this._YDT.TextChanged -= value3; } this._YDT = value; if (this._YDT != null) { this._YDT.KeyPress += value2; this._YDT.TextChanged += value3; } } }
        internal virtual global::System.Windows.Forms.TextBox XDT { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._XDT; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set { KeyPressEventHandler value2 = new KeyPressEventHandler(XDT_KeyPress); EventHandler value3 = new EventHandler(XDT_TextChanged); if (this._XDT != null) { this._XDT.KeyPress -= value2; this._XDT.TextChanged -= value3; } this._XDT = value; if (this._XDT != null) { this._XDT.KeyPress += value2; this._XDT.TextChanged += value3; } } }
        /// <summary>
        /// The final plain label. Like every property here it is internal virtual, so other code in
        /// the assembly can replace the label, and a derived class can override the accessors.
        /// </summary>
        internal virtual global::System.Windows.Forms.Label Label7 { [global::System.Diagnostics.DebuggerNonUserCode()] get => this._Label7; [MethodImpl(MethodImplOptions.Synchronized)][global::System.Diagnostics.DebuggerNonUserCode()] set => this._Label7 = value; }
    }
}
