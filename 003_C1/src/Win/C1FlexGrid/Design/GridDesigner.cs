using System;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Reflection;

namespace C1.Win.C1FlexGrid.Design
{
	/// <summary>
    /// Extends <see cref="System.Windows.Forms.Design.ControlDesigner"/> to provide 
    /// design time support for the grid controls.
	/// </summary>
    public class GridDesigner: ControlDesigner
    {
		#region Overrides
		/// <summary>
		/// Initializes the designers and adds the verbs.
		/// </summary>
        /// <param name="component"><see cref="System.ComponentModel.IComponent"/> to associate with the control designer.</param>
        public override void Initialize(System.ComponentModel.IComponent component)
		{
			// The base designer is set up first so that Verbs is ready before the About verb is
			// added.
			base.Initialize(component);
            // The verb caption uses the product name from the assembly that holds ProviderInfo; a
            // missing AssemblyProductAttribute would throw a NullReferenceException during
            // Initialize.
            Verbs.Add(new System.ComponentModel.Design.DesignerVerb(
                          $"About {((AssemblyProductAttribute)Attribute.GetCustomAttribute(Assembly.GetAssembly(typeof(ProviderInfo)), typeof(AssemblyProductAttribute))).Product}...", new EventHandler(this.doAbout)));
		}
		#endregion
		#region Helper Methods
		void doAbout(object sender, EventArgs e) {
			ProviderInfo.ShowAboutBox(this);
		}
		#endregion
	}
}
