/*
 * Hooks for application start and end, unhandled errors, and session start and end. Every handler
 * is empty, so none of these events changes any state.
 */
namespace Album_Fotos {
    using System;
    using System.Data.SqlClient;
    
    
    public class Global : System.Web.HttpApplication {
        
        private void Application_Start(object sender, EventArgs e) {
        }
        
        private void Application_End(object sender, EventArgs e) {
        }
        
        /// <summary>
        /// Errors are neither logged nor cleared here, so ASP.NET's default error handling applies.
        /// </summary>
        private void Application_Error(object sender, EventArgs e) {
        }
        
        private void Session_Start(object sender, EventArgs e) {
        }
        
        private void Session_End(object sender, EventArgs e) {
        }
    }
}
