/*
 * Sends users back to Login.aspx. It checks each request twice: once at BeginRequest, by looking
 * at the referrer, and again after session state is acquired, by looking for the LoginMode session
 * value. Both checks build the login path the same way and leave requests for Login.aspx itself
 * alone.
 */
namespace ASP
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Web;

    [CompilerGlobalScope]
    public class global_asax : HttpApplication
    {
        private static bool __initialized;

        public void Application_Start(global::System.Object sender, global::System.EventArgs e)
        {
        }

        public void Application_End(global::System.Object sender, global::System.EventArgs e)
        {
        }

        public void Application_Error(global::System.Object sender, global::System.EventArgs e)
        {
        }

        public void Session_Start(global::System.Object sender, global::System.EventArgs e)
        {
        }

        public void Session_End(global::System.Object sender, global::System.EventArgs e)
        {
        }

        public void Application_OnBeginRequest(object sender, EventArgs e)
        {
            System.String sLoginFilePath = "";
            System.String sLoginPage = "";

            // TrimEnd keeps the slash from doubling: an ApplicationPath of "/" gives
            // "/Login.aspx", and "/app" gives "/app/Login.aspx".
            sLoginFilePath = Request.ApplicationPath.TrimEnd('/')+"/Login.aspx";
            sLoginPage = Request.ApplicationPath.TrimEnd('/')+"/Login.aspx";

            if (Request.FilePath != sLoginFilePath)
            {
                // A request with no referrer, such as a typed or bookmarked URL, always goes to
                // the login page.
                if (Request.UrlReferrer == null)
                {
                    Response.Redirect(sLoginPage);
                }
                else
                {
                    Uri oLoginUri = new Uri(Request.Url, Request.ApplicationPath);
                    if(!Request.UrlReferrer.AbsoluteUri.StartsWith(oLoginUri.ToString()))
                    {
                        Response.Redirect(sLoginPage);
                    }
                }
            }
        }

        public void Application_PostAcquireRequestState(object sender, EventArgs e)
        {
            // A page with session state is served only after Login.aspx has set LoginMode; Login.aspx removes it again when it is shown.
            System.String sLoginPage = Request.ApplicationPath.TrimEnd('/') + "/Login.aspx";
            // Session is null for handlers without session state, so those requests skip this
            // check.
            if (Context.Session != null && Session["LoginMode"] == null && Request.FilePath != sLoginPage)
            {
                Response.Redirect(sLoginPage);
            }
        }

        [global::System.Diagnostics.DebuggerNonUserCode()]
        public global_asax() 
        {
            // The static flag is set by the first instance and stays set for later instances.
            if ((!__initialized)) 
            {
                __initialized = true;
            }
        }

        protected global::System.Web.Profile.DefaultProfile Profile
        {
            get
            {
                return ((global::System.Web.Profile.DefaultProfile)(this.Context.Profile));
            }
        }
    }
}

namespace __ASP
{
    class FastObjectFactory_app_global_asax
    {
        private FastObjectFactory_app_global_asax()
        {
        }

        /// <summary>
        /// Each call builds a new application instance.
        /// </summary>
        public static object Create_ASP_global_asax()
        {
            return new ASP.global_asax();
        }
    }
}
