// Example customer scripts for the script-* commands of the host stand-in. The host compiles this
// file at run time, as it would load a compiled script assembly.
using System;
using Galtarix.AscentCapture.NetScripting;

namespace ExampleScripts
{
    // Script of the Vendor field: shows the vendor in capitals and refuses an empty one.
    public class VendorField : FieldScript
    {
        public VendorField()
        {
            FieldFormatting += (sender, e) => e.DisplayValue = e.DisplayValue.ToUpperInvariant();
            FieldPostProcessing += (sender, e) =>
            {
                if (IndexField.Value.Trim() == "")
                    throw new ValidationErrorException("Vendor is required", IndexField);
            };
        }
    }

    [SuppressFieldEventsOnDocClose(true)]
    public class InvoiceDocument : DocumentValidationScript
    {
        [IndexFieldVariable("Vendor")]
        VendorField Vendor;

        [IndexFieldVariable("Amount")]
        FieldScript Amount;

        public InvoiceDocument()
        {
            BatchLoading += (sender, e) => Console.WriteLine("script: loading " + e.Batch.Name);
            BatchUnloading += (sender, e) => Console.WriteLine("script: unloading " + e.Batch.Name);
            DocumentPreProcessing += (sender, e) => e.SaveAndSkip = e.AlreadyProcessed;
            DocumentPostProcessing += (sender, e) =>
            {
                if (!e.DataAccepted)
                    throw new RejectAndSkipDocumentException("Invoice rejected");
            };
        }
    }

    public class InvoiceFolder : FolderValidationScript
    {
        [IndexFieldVariable("Customer")]
        FieldScript Customer;

        public InvoiceFolder()
        {
            FolderPreProcessing += (sender, e) => e.SaveAndSkip = e.AlreadyProcessed;
            FolderPostProcessing += (sender, e) =>
            {
                if (!e.DataAccepted)
                    throw new FatalErrorException("Folder refused");
            };
        }
    }

    public class InvoiceRecognition : RecognitionScript
    {
        public InvoiceRecognition()
        {
            BatchLoading += (object sender, ref bool bImageFileRequired) => bImageFileRequired = false;
            RecognitionPreProcessing += (sender, e) =>
            {
                if (e.Confidence < 50) e.Confidence = 50;
                e.SaveAndSkip = e.SearchText == "";
            };
            RecognitionPostProcessing += (sender, e) => e.Value = e.Value.Trim();
        }
    }
}
