/*
 * Supplies the Visual Basic style My objects (Computer, Application, User, Forms and WebServices),
 * each built once per thread on first use by a ThreadSafeObjectProvider. MyForms gives lazy
 * default form instances. Reading FrmMain creates a form when none exists or the old one was
 * disposed, and setting it to null disposes it. Create__Instance__ tracks types under construction
 * in a per-thread table, so a form whose constructor reads its own default instance fails instead
 * of recursing. MyApplication.Main runs the form returned by Forms.FrmMain, which is how that
 * default instance first comes into being.
 */
#region Imports

using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Reflection;

using System.Resources;
using Microsoft.VisualBasic.ApplicationServices;

#endregion
#pragma warning disable 0436

namespace Cyvinex.My
{
	/// <summary>
	/// Module MyProject.
	/// </summary>
    [global::Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "10.0.0.0")]
    internal sealed class MyProject
	{

		/// <summary>
		/// The attribute refers to Create__Instance__ and Dispose__Instance__ by name, so those
		/// methods must keep these names.
		/// </summary>
		[MyGroupCollection("System.Windows.Forms.Form", "Create__Instance__", "Dispose__Instance__", "My.MyProject.Forms")]
		[EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class MyForms
		{
			
			/// <summary>
			/// Null until FrmMain is first read, and null again after the property is set to null.
			/// </summary>
			public FrmMain m_FrmMain;
			
			/// <summary>
			/// ThreadStatic, so each thread starts with a null table; that is why
			/// Create__Instance__ creates it on demand.
			/// </summary>
			[ThreadStatic()]
			private static Hashtable m_FormBeingCreated;
			
			public FrmMain FrmMain
			{
				[DebuggerHidden()]
				get
				{
					// The result is stored back so that a disposed form is replaced in this field,
					// and the next read after disposal returns a new form.
					this.m_FrmMain = Create__Instance__<FrmMain>(this.m_FrmMain);
					return this.m_FrmMain;
				}
				[DebuggerHidden()]
				set
				{
					// Setting the same reference, including null when the field is already null,
					// does nothing. Any other non-null value is rejected, so the only change
					// allowed is to null. This is why Dispose__Instance__ never receives a null
					// instance from here.
					if (ReferenceEquals(value, this.m_FrmMain))
					{
						return;
					}
					if (value != null)
					{
						throw new ArgumentException("Property can only be set to Nothing");
					}
					this.Dispose__Instance__<FrmMain>(ref this.m_FrmMain);
				}
			}
			
			[DebuggerHidden()]
			private static T Create__Instance__<T>(T Instance)where T: Form, new()
			{
                bool SetProjectError(Exception exception) { ProjectData.SetProjectError(exception); return true; }

                if ((Instance == null) || Instance.IsDisposed)
				{
					// If T is already in the table, its constructor has re-entered this getter,
					// for example FrmMain's constructor reading MyProject.Forms.FrmMain. That case
					// throws instead of recursing without end.
					if (MyProject.MyForms.m_FormBeingCreated != null)
					{
						if (MyProject.MyForms.m_FormBeingCreated.ContainsKey(typeof(T)))
						{
							throw new InvalidOperationException(Utils.GetResourceString("WinForms_RecursiveFormCreate"));
						}
					}
					else
					{
						MyProject.MyForms.m_FormBeingCreated = new Hashtable();
					}
					// Adding the type before new T() and removing it in finally keeps the table
					// exact even when the constructor throws, so a failed attempt does not block
					// later ones.
					MyProject.MyForms.m_FormBeingCreated.Add(typeof(T), null);
					try
					{
						try
						{
							return new T();
						}
						catch (TargetInvocationException projectError) when (SetProjectError(projectError) && projectError.InnerException != null)
						{
							// The filter always records the error through SetProjectError, but
							// handles only exceptions that carry an inner exception. That inner
							// exception is rewrapped with its message and kept as the cause.
							string str = Utils.GetResourceString("WinForms_SeeInnerException", new string[]
							{
								projectError.InnerException.Message
							});
							throw new InvalidOperationException(str, projectError.InnerException);
						}
					}
					finally
					{
						MyProject.MyForms.m_FormBeingCreated.Remove(typeof(T));
					}
				}
				return Instance;
			}
			
			[DebuggerHidden()]
			private void Dispose__Instance__<T>(ref T instance)where T: Form
			{
				// Disposes the form, then clears the caller's field through ref so the next read
				// of FrmMain builds a new form.
				instance.Dispose();
				instance = default(T);
            }
			
			[EditorBrowsable(EditorBrowsableState.Never)]
            [DebuggerHidden()]
            public MyForms()
			{
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override bool Equals(object o)
			{
				// GetObjectValue returns a reference argument unchanged, so this is plain
				// reference equality.
				return base.Equals(RuntimeHelpers.GetObjectValue(o));
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override int GetHashCode()
			{
				return base.GetHashCode();
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			internal new Type GetType()
			{
				// new hides object.GetType for callers that see a MyForms, and reports MyForms
				// itself.
				return typeof(MyProject.MyForms);
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override string ToString()
			{
				return base.ToString();
			}
		}

		#region My.MyWebServices
		[MyGroupCollection("System.Web.Services.Protocols.SoapHttpClientProtocol", "Create__Instance__", "Dispose__Instance__", "")]
		[EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class MyWebServices
		{
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override bool Equals(object o)
			{
				return base.Equals(RuntimeHelpers.GetObjectValue(o));
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override int GetHashCode()
			{
				return base.GetHashCode();
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			internal new Type GetType()
			{
				return typeof(MyProject.MyWebServices);
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden()]
			public override string ToString()
			{
				return base.ToString();
			}
			
			/// <summary>
			/// Creates on first request like the form factory, but without the recursion guard or
			/// the disposed check.
			/// </summary>
			[DebuggerHidden()]
			private static T Create__Instance__<T>(T instance)where T: new()
			{
				if (instance == null)
				{
					return new T();
				}
				return instance;
			}
			
			[DebuggerHidden()]
			private void Dispose__Instance__<T>(ref T instance)
			{
				// Only clears the reference; nothing is disposed for these types.
				instance = default(T);
            }
			
			[EditorBrowsable(EditorBrowsableState.Never)]
            [DebuggerHidden()]
            public MyWebServices()
			{
			}
		}
		#endregion
		/// <summary>
		/// The ThreadStatic field makes each thread build its own T on its first read, through
		/// Activator.CreateInstance. The field is shared by every provider of the same T, so a
		/// provider object carries no state of its own.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[ComVisible(false)]
        internal sealed class ThreadSafeObjectProvider<T>where T: new()
		{
			[ThreadStatic()]
			private static T m_ThreadStaticValue;
			
			internal T GetInstance
			{
				[DebuggerHidden()]
				get
				{
					if (MyProject.ThreadSafeObjectProvider<T>.m_ThreadStaticValue == null)
					{
						// Built once per thread, so repeated reads on one thread return the same
						// object, while another thread gets a different one.
						MyProject.ThreadSafeObjectProvider<T>.m_ThreadStaticValue = Activator.CreateInstance<T>();
					}
					return MyProject.ThreadSafeObjectProvider<T>.m_ThreadStaticValue;
				}
			}
			
			[EditorBrowsable(EditorBrowsableState.Never)]
            [DebuggerHidden()]
            public ThreadSafeObjectProvider()
			{
			}
		}
		#region My.MyComputer

        [HelpKeyword("My.Computer")]
        internal static MyComputer Computer {
            [DebuggerHidden()]
            get {
                return m_ComputerObjectProvider.GetInstance;
            }
        }
        private static readonly ThreadSafeObjectProvider<MyComputer> m_ComputerObjectProvider = new ThreadSafeObjectProvider<MyComputer>();
		#endregion

        #region My.MyApplication

        [HelpKeyword("My.Application")]
        internal static MyApplication Application {
            [DebuggerHidden()]
            get {
                // MySettings.Default subscribes its Shutdown handler on the instance returned
                // here.
                return m_AppObjectProvider.GetInstance;
            }
        }
        private static readonly ThreadSafeObjectProvider<MyApplication> m_AppObjectProvider = new ThreadSafeObjectProvider<MyApplication>();
        #endregion


        #region My.User

        [HelpKeyword("My.User")]
        internal static User User {
            [DebuggerHidden()]
            get {
                return m_UserObjectProvider.GetInstance;
            }
        }

        private static readonly ThreadSafeObjectProvider<global::Microsoft.VisualBasic.ApplicationServices.User> m_UserObjectProvider = new ThreadSafeObjectProvider<global::Microsoft.VisualBasic.ApplicationServices.User>();
        #endregion


        #region My.Forms

        [HelpKeyword("My.Forms")]
        internal static MyForms Forms {
            [DebuggerHidden()]
            get {
                return m_MyFormsObjectProvider.GetInstance;
            }
        }

        /// <summary>
        /// Unlike the other provider fields this one is not readonly. Since a provider holds no
        /// state, swapping it would not change the per-thread MyForms.
        /// </summary>
        private static ThreadSafeObjectProvider<MyForms> m_MyFormsObjectProvider = new ThreadSafeObjectProvider<MyForms>();
        #endregion


        #region My.WebServices

        [HelpKeyword("My.WebServices")]
        internal static MyWebServices WebServices {
            [DebuggerHidden()]
            get {
                return m_MyWebServicesObjectProvider.GetInstance;
            }
        }

        private static readonly ThreadSafeObjectProvider<MyWebServices> m_MyWebServicesObjectProvider = new ThreadSafeObjectProvider<MyWebServices>();
        #endregion
    }
}

#pragma warning restore 0436
