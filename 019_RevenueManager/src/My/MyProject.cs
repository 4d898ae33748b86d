using System;
using System.CodeDom.Compiler;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic.CompilerServices;
using CLibrary;
using System.Security.Principal;
using RevenueManager;

namespace RevenueManager.My
{
    [EditorBrowsable(EditorBrowsableState.Never), GeneratedCode("MyTemplate", "8.0.0.0")]
    internal class MyApplication : WindowsFormsApplicationBase
    {
        [STAThread, DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Advanced), MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Main(string[] Args)
        {
            try
            {
                Application.SetCompatibleTextRenderingDefault(WindowsFormsApplicationBase.UseCompatibleTextRendering);
            }
            finally
            {
            }
            MyProject.Application.Run(Args);
        }

        [DebuggerStepThrough(), MethodImpl(MethodImplOptions.NoInlining)]
        public MyApplication()
            : base(AuthenticationMode.ApplicationDefined)
        {
            this.Startup += new StartupEventHandler(this.MyApplication_Startup);
            base.IsSingleInstance = false;
            base.EnableVisualStyles = false;
            base.SaveMySettingsOnExit = true;
            base.ShutdownStyle = ShutdownMode.AfterMainFormCloses;
        }

        [DebuggerStepThrough(), MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnCreateMainForm()
        {
            this.MainForm = (Form)MyProject.Forms.MainForm;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MyApplication_Startup(object sender, StartupEventArgs e)
        {
            AppDomain currentDomain = AppDomain.CurrentDomain;
            currentDomain.UnhandledException += new System.UnhandledExceptionEventHandler(this.MYExceptionHandler);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MYExceptionHandler(object sender, System.UnhandledExceptionEventArgs e)
        {
            Exception ex = (Exception)e.ExceptionObject;
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, ex.Message);
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never), GeneratedCode("MyTemplate", "8.0.0.0")]
    internal class MyComputer : Microsoft.VisualBasic.Devices.Computer
    {
        [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
        public MyComputer()
        {
        }
    }

    [GeneratedCode("MyTemplate", "8.0.0.0"), StandardModule, HideModuleName]
    internal sealed class MyProject
    {
        private static readonly ThreadSafeObjectProvider<MyComputer> m_ComputerObjectProvider = new ThreadSafeObjectProvider<MyComputer>();
        private static readonly ThreadSafeObjectProvider<MyApplication> m_AppObjectProvider = new ThreadSafeObjectProvider<MyApplication>();
        private static readonly ThreadSafeObjectProvider<User> m_UserObjectProvider = new ThreadSafeObjectProvider<User>();
        private static ThreadSafeObjectProvider<MyForms> m_MyFormsObjectProvider = new ThreadSafeObjectProvider<MyForms>();
        private static readonly ThreadSafeObjectProvider<MyWebServices> m_MyWebServicesObjectProvider = new ThreadSafeObjectProvider<MyWebServices>();

        [MyGroupCollection("System.Windows.Forms.Form", "Create__Instance__", "Dispose__Instance__", "My.MyProject.Forms"), EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class MyForms
        {
            public AboutScreen m_AboutScreen;
            public CMPracticeSelectForm m_CMPracticeSelectForm;
            public ConnectionChooser m_ConnectionChooser;
            public fmByPass m_fmByPass;
            public LoginForm m_LoginForm;
            public MainForm m_MainForm;
            public NewSplash m_NewSplash;
            [ThreadStatic()]
            private static Hashtable m_FormBeingCreated;

            [DebuggerHidden(), DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
            private static T Create__Instance__<T>(T Instance) where T : Form, new()
            {
                bool SetProjectError(Exception exception)
                {
                    ProjectData.SetProjectError(exception);
                    return true;
                }

                if (Instance == null || Instance.IsDisposed)
                {
                    if (MyProject.MyForms.m_FormBeingCreated != null)
                    {
                        if (MyProject.MyForms.m_FormBeingCreated.ContainsKey(typeof(T)))
                        {
                            throw new InvalidOperationException(Utils.GetResourceString("WinForms_RecursiveFormCreate", new string[0]));
                        }
                    }
                    else
                    {
                        MyProject.MyForms.m_FormBeingCreated = new Hashtable();
                    }
                    MyProject.MyForms.m_FormBeingCreated.Add(typeof(T), null);
                    try
                    {
                        return Activator.CreateInstance<T>();
                    }
                    catch (TargetInvocationException ex) when (SetProjectError(ex) && ex.InnerException != null)
                    {
                        throw new InvalidOperationException(Utils.GetResourceString("WinForms_SeeInnerException", new string[] { ex.InnerException.Message }), ex.InnerException);
                    }
                    finally
                    {
                        MyProject.MyForms.m_FormBeingCreated.Remove(typeof(T));
                    }
                }
                return Instance;
            }

            [DebuggerHidden(), DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
            private void Dispose__Instance__<T>(ref T instance) where T : Form
            {
                instance.Dispose();
                instance = default(T);
            }

            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public MyForms()
            {
            }

            #region "My.Forms Module Member for management purposes"
            public AboutScreen AboutScreen
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_AboutScreen = Create__Instance__<AboutScreen>(this.m_AboutScreen);
                    return this.m_AboutScreen;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_AboutScreen)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_AboutScreen);
                }

            }
            public CMPracticeSelectForm CMPracticeSelectForm
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_CMPracticeSelectForm = Create__Instance__<CMPracticeSelectForm>(this.m_CMPracticeSelectForm);
                    return this.m_CMPracticeSelectForm;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_CMPracticeSelectForm)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_CMPracticeSelectForm);
                }

            }
            public ConnectionChooser ConnectionChooser
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_ConnectionChooser = Create__Instance__<ConnectionChooser>(this.m_ConnectionChooser);
                    return this.m_ConnectionChooser;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_ConnectionChooser)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_ConnectionChooser);
                }

            }
            public fmByPass fmByPass
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_fmByPass = Create__Instance__<fmByPass>(this.m_fmByPass);
                    return this.m_fmByPass;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_fmByPass)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_fmByPass);
                }

            }
            public LoginForm LoginForm
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_LoginForm = Create__Instance__<LoginForm>(this.m_LoginForm);
                    return this.m_LoginForm;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_LoginForm)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_LoginForm);
                }

            }
            public MainForm MainForm
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_MainForm = Create__Instance__<MainForm>(this.m_MainForm);
                    return this.m_MainForm;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_MainForm)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_MainForm);
                }

            }
            public NewSplash NewSplash
            {
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    this.m_NewSplash = Create__Instance__<NewSplash>(this.m_NewSplash);
                    return this.m_NewSplash;
                }
                [DebuggerNonUserCode, MethodImpl(MethodImplOptions.NoInlining)]
                set
                {
                    if (value == this.m_NewSplash)
                    {
                        return;
                    }
                    if ((value != null))
                    {
                        throw new ArgumentException("Property can only be set to Nothing.  Consider using My.Forms.Dispose methods instead.");
                    }
                    Dispose__Instance__(ref this.m_NewSplash);
                }

            }

            #endregion

            #region "My.Forms Module Member for VB.NET backward compatibility"
            [EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public override bool Equals(object o)
            {
                return base.Equals(RuntimeHelpers.GetObjectValue(o));
            }

            [EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public override int GetHashCode()
            {
                return base.GetHashCode();
            }

            [EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            internal new Type GetType()
            {
                return typeof(MyProject.MyForms);
            }

            [EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public override string ToString()
            {
                return base.ToString();
            }

            #endregion

        }

        [EditorBrowsable(EditorBrowsableState.Never), MyGroupCollection("System.Web.Services.Protocols.SoapHttpClientProtocol", "Create__Instance__", "Dispose__Instance__", "")]
        internal sealed class MyWebServices
        {
            #region "My.WebServices Module Member for VB.NET backward compatibility"
            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public override bool Equals(object o)
            {
                return base.Equals(RuntimeHelpers.GetObjectValue(o));
            }

            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public override int GetHashCode()
            {
                return base.GetHashCode();
            }

            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            internal new Type GetType()
            {
                return typeof(MyProject.MyWebServices);
            }

            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public override string ToString()
            {
                return base.ToString();
            }

            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            private static T Create__Instance__<T>(T instance) where T : new()
            {
                if (instance == null)
                {
                    return new T();
                }
                return instance;
            }

            #endregion
            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            private void Dispose__Instance__<T>(ref T instance)
            {
                instance = default(T);
            }

            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public MyWebServices()
            {
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never), ComVisible(false)]
        internal sealed class ThreadSafeObjectProvider<T> where T : new()
        {
            [ThreadStatic()]
            private static T m_ThreadStaticValue;

            internal T GetInstance
            {
                [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
                get
                {
                    if (MyProject.ThreadSafeObjectProvider<T>.m_ThreadStaticValue == null)
                    {
                        MyProject.ThreadSafeObjectProvider<T>.m_ThreadStaticValue = new T();
                    }
                    return MyProject.ThreadSafeObjectProvider<T>.m_ThreadStaticValue;
                }
            }

            [DebuggerHidden(), EditorBrowsable(EditorBrowsableState.Never), MethodImpl(MethodImplOptions.NoInlining)]
            public ThreadSafeObjectProvider()
            {
            }
        }

        [HelpKeyword("My.Computer")]
        internal static MyComputer Computer
        {
            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return MyProject.m_ComputerObjectProvider.GetInstance;
            }
        }

        [HelpKeyword("My.User")]
        internal static User User
        {
            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return MyProject.m_UserObjectProvider.GetInstance;
            }
        }

        [HelpKeyword("My.Application")]
        internal static MyApplication Application
        {
            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return MyProject.m_AppObjectProvider.GetInstance;
            }
        }

        [HelpKeyword("My.WebServices")]
        internal static MyProject.MyWebServices WebServices
        {
            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return MyProject.m_MyWebServicesObjectProvider.GetInstance;
            }
        }

        [HelpKeyword("My.Forms")]
        internal static MyProject.MyForms Forms
        {
            [DebuggerHidden(), MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return MyProject.m_MyFormsObjectProvider.GetInstance;
            }
        }

    }
}
