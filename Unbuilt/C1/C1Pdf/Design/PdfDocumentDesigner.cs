/*
 * Adds a designer verb to the component at design time; invoking it shows an about box for the
 * designed component.
 */
using System;
using System.ComponentModel.Design;
using Licensing.Win;
using C1.Util.Localization;


#pragma warning disable 1591
namespace C1.C1Pdf.Design
{
  internal class PdfDocumentDesigner : ComponentDesigner
  {
    public override void Initialize(System.ComponentModel.IComponent component)
    {
      base.Initialize(component);
      // Added after base initialization, which sets the Component property that ShowAboutBox
      // passes on.
      Verbs.Add(new DesignerVerb(G.dr("About C1PdfDocument..."), ShowAboutBox));
    }

    void ShowAboutBox(object sender, EventArgs e)
    {
      ProviderInfo.ShowAboutBox(Component);
    }
  }
}
