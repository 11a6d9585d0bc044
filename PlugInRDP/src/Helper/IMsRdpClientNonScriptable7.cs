/*
 * Declares a COM interface of the Remote Desktop client control so that managed code can call
 * DisableDpiCursorScalingForProcess on it. Since the interface derives only from IUnknown, every
 * call goes through the native vtable by position, not by name. The order and count of the
 * declarations therefore decide which native slot each method binds to.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace PlugInRDP.Helper
{
    /// <summary>
    /// https://learn.microsoft.com/en-us/windows/win32/api/mstscax/nn-mstscax-imsrdpclientnonscriptable7
    /// </summary>
    [ComImport]
    [Guid("71B4A60A-FE21-46D8-A39B-8E32BA0C5ECC")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    interface IMsRdpClientNonScriptable7
    {
        /// <summary>
        /// The sixty-five placeholders only reserve the vtable slots that come before
        /// DisableDpiCursorScalingForProcess, so that the real method lands on its native slot.
        /// Adding, removing or reordering any of them shifts that method onto a different native
        /// entry.
        /// </summary>
        void Stub1();
        void Stub2();
        void Stub3();
        void Stub4();
        void Stub5();
        void Stub6();
        void Stub7();
        void Stub8();
        void Stub9();
        void Stub10();
        void Stub11();
        void Stub12();
        void Stub13();
        void Stub14();
        void Stub15();
        void Stub16();
        void Stub17();
        void Stub18();
        void Stub19();
        void Stub20();
        void Stub21();
        void Stub22();
        void Stub23();
        void Stub24();
        void Stub25();
        void Stub26();
        void Stub27();
        void Stub28();
        void Stub29();
        void Stub30();
        void Stub31();
        void Stub32();
        void Stub33();
        void Stub34();
        void Stub35();
        void Stub36();
        void Stub37();
        void Stub38();
        void Stub39();
        void Stub40();
        void Stub41();
        void Stub42();
        void Stub43();
        void Stub44();
        void Stub45();
        void Stub46();
        void Stub47();
        void Stub48();
        void Stub49();
        void Stub50();
        void Stub51();
        void Stub52();
        void Stub53();
        void Stub54();
        void Stub55();
        void Stub56();
        void Stub57();
        void Stub58();
        void Stub59();
        void Stub60();
        void Stub61();
        void Stub62();
        void Stub63();
        void Stub64();
        void Stub65();

        /// <summary>
        /// Disables DPI cursor scaling for the current process.
        /// https://learn.microsoft.com/en-us/windows/win32/api/mstscax/nf-mstscax-imsrdpclientnonscriptable7-disabledpicursorscalingforprocess
        /// </summary>
        [DispId(45)]
        void DisableDpiCursorScalingForProcess();
    }
}
