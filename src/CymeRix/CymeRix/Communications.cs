/*
 * Sends invoice bytes to the Azure Form Recognizer prebuilt-invoice model and turns the answer
 * into an ObmezaFormRecognizerModel. The constructor only stores the endpoint and key, and
 * SendInvoice does the rest on each call. It builds a credential, a client and fixed
 * Spanish-locale options, adds the optional page list, sets TLS, wraps the bytes in a stream and
 * waits for the analysis to finish. It then hands the AnalyzeResult to ProcessResponse and stamps
 * the operation id on the returned model. ProcessResponse copies the raw text and layout lists,
 * then walks every analyzed document, copying typed invoice fields and line items. Every failure
 * leaves SendInvoice as a plain Exception with a Spanish message.
 */
using Azure;
using Azure.AI.FormRecognizer.DocumentAnalysis;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using static ObmezaFormRecognizerModel;
namespace CymeRix
{
    /// <summary>
    /// Holds no client or connection between calls, only the two strings set in the constructor, so
    /// each SendInvoice call starts from scratch against the same endpoint and key.
    /// </summary>
    public class Communications
    {
        /// <summary>
        /// Credentials are held as given and used for a new client on each SendInvoice call.
        /// </summary>
        private string _apikey;
        
        /// <summary>
        /// Besides being parsed into the client Uri, this text is also quoted in the error message
        /// raised when the service rejects a request.
        /// </summary>
        private string _endpoint;

        /// <summary>
        /// Constructor
        /// </summary>

        public Communications(string endpoint, string apikey)
        {
            this._endpoint = endpoint;
            this._apikey = apikey;
          
        }

        /// <summary>
        /// Send Pdf to the service and return Response model
        /// </summary>
        public ObmezaFormRecognizerModel SendInvoice(byte[] file, List<string> pages=null)
        {
            // Returns the model built by ProcessResponse with Status set to the operation id. A
            // null or empty pages list adds no page restriction, so the whole file is analyzed.
            AzureKeyCredential credential = new AzureKeyCredential(_apikey);
            // A new client is built on every call; a malformed endpoint makes the Uri constructor
            // throw before any request.
            DocumentAnalysisClient client = new DocumentAnalysisClient(new Uri(_endpoint), credential);
            // The locale is fixed here and callers cannot change it; only the page list is
            // configurable per call.
            AnalyzeDocumentOptions options = new AnalyzeDocumentOptions()
            {
                Locale = "es-ES"
            };
            
            if (pages != null) 
            {
                foreach(string page in pages)
                {
                    // Entries are passed through unchecked and the service reads their format.
                    options.Pages.Add(page);
                }
            }
            // Sets TLS 1.2 for the whole process before the request, since ServicePointManager is
            // global under .NET Framework.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            // This empty model is always replaced on success, because every failure path below
            // throws, so SendInvoice never returns it unfilled.
            ObmezaFormRecognizerModel res =  new ObmezaFormRecognizerModel();
            // The stream wraps the caller's array without copying it and is disposed after the
            // call. A null file throws ArgumentNullException here, outside the try, so that error
            // reaches the caller without being rewrapped.
            using (MemoryStream ms = new MemoryStream(file))
            {
                // Both catch blocks rethrow as plain Exception, so callers can tell failure kinds
                // apart only by message text, not by exception type.
                try
                {
                    // WaitUntil.Completed makes the call poll until analysis ends, so this thread
                    // can block for a long time.
                    var operation = client.AnalyzeDocument(WaitUntil.Completed, "prebuilt-invoice",ms,options);

                    // Read after the wait, so it holds the finished analysis.
                    AnalyzeResult result = operation.Value;

                    // Mapping runs inside the try, so a fault in ProcessResponse, such as an
                    // unexpected null in the result, comes out through the general catch as an
                    // "Error 500" message.
                    res = ProcessResponse(result);
                    // Status holds the long-running operation id rather than a state word.
                    res.Status = operation.Id;
                }
                catch(RequestFailedException ex)
                {
                    // Every service failure, including authentication and bad input, is reported
                    // as a connection problem and the original exception is not kept.
                    throw new Exception("No se ha podido conectar con el extremo "+ _endpoint +". Revise los datos de configuración.");
                }
                catch(Exception ex)
                {
                    // Other errors are rewrapped with only the message and inner exception text;
                    // the stack trace of the original is lost.
                    throw new Exception(string.Format("Error 500: {0}. {1}",ex.Message,ex.InnerException));
                }
            }
            // Reached only when both the analysis and the mapping succeeded.
            return res;
        }

        /// <summary>
        /// Serialize results
        /// </summary>
        private ObmezaFormRecognizerModel ProcessResponse(AnalyzeResult result)
        {
            // Builds a fresh model from one AnalyzeResult in three stages: raw content and layout
            // lists, key-value pairs, then per-document invoice fields. Status is left for
            // SendInvoice to set afterwards.
            ObmezaFormRecognizerModel model = new ObmezaFormRecognizerModel();
            // The full extracted text is kept alongside the structured fields, so callers can
            // search it for values the model did not map.
            model.Response= result.Content;
            // Serializing the SDK objects with Newtonsoft and reading them back gives plain local
            // types that System.Text.Json can later write.
            model.FormRecognizerJsonParrafos = JsonConvert.DeserializeObject<List<FormRecognizerJsonParrafos.Paraghraf>>(JsonConvert.SerializeObject(result.Paragraphs));
            // The same round trip is used for pages. Newtonsoft ignores JSON members that have no
            // matching property on Pagina, so renamed properties quietly stay at their defaults
            // instead of failing.
            model.FormRecognizerJsonPaginas = JsonConvert.DeserializeObject<List<FormRecognizerJsonPaginas.Pagina>>(JsonConvert.SerializeObject(result.Pages));
            // A null Tables list serializes to "null" and deserializes back to null, so the
            // property is null rather than an empty list in that case.
            model.FormRecognizerJsonTables = JsonConvert.DeserializeObject<List<FormRecognizerJsonTables.Table>>(JsonConvert.SerializeObject(result.Tables));
            // model.KeyValuePairs is used without being created here, so the list must already
            // exist on a new model or the first Add throws.
            foreach (DocumentKeyValuePair kvp in result.KeyValuePairs)
            {
                // Pairs are kept only when both key and value were found; a key without a value is
                // dropped.
                if (kvp.Value != null && kvp.Key!=null)
                {
                    // Only the text content of key and value is copied; confidence and position
                    // are not kept.
                    model.KeyValuePairs.Add(new KeyValuesPair
                    {
                        Key = kvp.Key.Content,
                        Value = kvp.Value.Content
                    });

                }
            }
            // Each document overwrites the same model fields, so with several documents the last
            // one found wins per field.
            for (int i = 0; i < result.Documents.Count; i++)
            {
               
                // Each field below follows one pattern: look up the prebuilt invoice field name,
                // check the reported type, then convert. A missing name or a different type leaves
                // the model property unchanged, so it may still hold a value from an earlier
                // document.
                AnalyzedDocument document = result.Documents[i];

                // Vendor Information
                if (document.Fields.TryGetValue("VendorName", out DocumentField vendorNameField))
                {
                    // The type check skips values the service returned in a different type;
                    // AsString would throw on those.
                    if (vendorNameField.FieldType == DocumentFieldType.String)
                    {
                        string vendorName = vendorNameField.Value.AsString();
                        model.VendorName = vendorName;
                    }
                }

                // Tax ids are stored as read, with no removal of separators and no format check.
                if (document.Fields.TryGetValue("VendorTaxId", out DocumentField vendorTaxIdField))
                {
                    if (vendorTaxIdField.FieldType == DocumentFieldType.String)
                    {
                        string vendorTaxId = vendorTaxIdField.Value.AsString();
                        model.VendorTaxId = vendorTaxId;
                    }
                }

                // Customer Information
                if (document.Fields.TryGetValue("CustomerName", out DocumentField customerNameField))
                {
                    if (customerNameField.FieldType == DocumentFieldType.String)
                    {
                        string customerName = customerNameField.Value.AsString();
                        model.CustomerName =customerName;
                    }
                }

                if (document.Fields.TryGetValue("CustomerTaxId", out DocumentField customerTaxIdField))
                {
                    if (customerTaxIdField.FieldType == DocumentFieldType.String)
                    {
                        string customerTaxId = customerTaxIdField.Value.AsString();
                        model.CustomerTaxId =  customerTaxId;
                    }
                }

                if (document.Fields.TryGetValue("CustomerId", out DocumentField customerIdField))
                {
                    if (customerIdField.FieldType == DocumentFieldType.String)
                    {
                        string customerId = customerIdField.Value.AsString();
                        model.CustomerId = customerId;
                    }
                }

                // Invoice Information
                if (document.Fields.TryGetValue("InvoiceId", out DocumentField invoiceIdField))
                {
                    // Kept as text, so leading zeros and letters in the invoice number survive,
                    // e.g. "000123-A".
                    if (invoiceIdField.FieldType == DocumentFieldType.String)
                    {
                        string invoiceId = invoiceIdField.Value.AsString();

                        model.InvoiceId = invoiceId;
                       
                    }
                }

                // Dates keep only the DateTime part of the offset, so offset information is
                // dropped.
                if (document.Fields.TryGetValue("InvoiceDate", out DocumentField invoiceDateField))
                {
                    if (invoiceDateField.FieldType == DocumentFieldType.Date)
                    {
                        DateTimeOffset invoiceDate = invoiceDateField.Value.AsDate();

                        // DateTimeOffset.DateTime keeps the clock time and gives
                        // DateTimeKind.Unspecified, e.g. 2024-03-05 00:00 +01:00 becomes
                        // 2024-03-05 00:00 with no zone attached.
                        model.InvoiceDate = invoiceDate.DateTime;

                    }
                }

                if (document.Fields.TryGetValue("ServiceEndDate", out DocumentField serviceEndDateField))
                {
                    if (serviceEndDateField.FieldType == DocumentFieldType.Date)
                    {
                        DateTimeOffset serviceEndDate = serviceEndDateField.Value.AsDate();

                        model.ServiceEndDate = serviceEndDate.DateTime;
                       
                    }
                }

                // The start and end dates are read independently; nothing checks that the start
                // comes before the end or that both are present.
                if (document.Fields.TryGetValue("ServiceStartDate", out DocumentField serviceStartDateField))
                {
                    if (serviceStartDateField.FieldType == DocumentFieldType.Date)
                    {
                        DateTimeOffset serviceStartDate = serviceStartDateField.Value.AsDate();
                        model.ServiceStartDate = serviceStartDate.DateTime;

                    }
                }

                if (document.Fields.TryGetValue("PurchaseOrder", out DocumentField purchaseOrderField))
                {
                    if (purchaseOrderField.FieldType == DocumentFieldType.String)
                    {
                        string purchaseOrder = purchaseOrderField.Value.AsString();
                        model.PurchaseOrder = purchaseOrder;
                       
                    }
                }

                if (document.Fields.TryGetValue("DueDate", out DocumentField dueDateField))
                {
                    if (dueDateField.FieldType == DocumentFieldType.Date)
                    {
                        DateTimeOffset dueDate = dueDateField.Value.AsDate();
                        model.DueDate = dueDate.DateTime;

                    }
                }

                // PaymentTerm stays free text and is not used to derive or check DueDate.
                if (document.Fields.TryGetValue("PaymentTerm", out DocumentField paymentTermField))
                {
                    if (paymentTermField.FieldType == DocumentFieldType.String)
                    {
                        string paymentTerm = paymentTermField.Value.AsString();
                        model.PaymentTerm = paymentTerm;
                       
                    }
                }

                // Address fields are read only when they arrive as strings; if the service returns
                // them as structured address values they are skipped and stay null.
                if (document.Fields.TryGetValue("RemittanceAddressRecipient", out DocumentField RemittanceAddressRecipientField))
                {
                    if (RemittanceAddressRecipientField.FieldType == DocumentFieldType.String)
                    {
                        string remittanceAddressRecipient = RemittanceAddressRecipientField.Value.AsString();
                        model.RemittanceAddressRecipient = remittanceAddressRecipient;

                    }
                }
                if (document.Fields.TryGetValue("ServiceAddress", out DocumentField ServiceAddressField))
                {
                    if (ServiceAddressField.FieldType == DocumentFieldType.String)
                    {
                        string serviceAddress = ServiceAddressField.Value.AsString();
                        model.ServiceAddress = serviceAddress;

                    }
                }
                if (document.Fields.TryGetValue("ServiceAddressRecipient", out DocumentField ServiceAddressRecipientField))
                {
                    if (ServiceAddressRecipientField.FieldType == DocumentFieldType.String)
                    {
                        string serviceAddressRecipient = ServiceAddressRecipientField.Value.AsString();
                        model.ServiceAddressRecipient = serviceAddressRecipient;

                    }
                }
                if (document.Fields.TryGetValue("RemittanceAddress", out DocumentField RemittanceAddressField))
                {
                    if (RemittanceAddressField.FieldType == DocumentFieldType.String)
                    {
                        string remittanceAddress = RemittanceAddressField.Value.AsString();
                        model.RemittanceAddress = remittanceAddress;

                    }
                }
                if (document.Fields.TryGetValue("ShippingAddressRecipient", out DocumentField ShippingAddressRecipientField))
                {
                    if (ShippingAddressRecipientField.FieldType == DocumentFieldType.String)
                    {
                        string shippingAddressRecipient = ShippingAddressRecipientField.Value.AsString();
                        model.ShippingAddressRecipient = shippingAddressRecipient;

                    }
                }

                if (document.Fields.TryGetValue("ShippingAddress", out DocumentField ShippingAddressField))
                {
                    if (ShippingAddressField.FieldType == DocumentFieldType.String)
                    {
                        string shippingAddress = ShippingAddressField.Value.AsString();
                        model.ShippingAddress = shippingAddress;

                    }
                }
                if (document.Fields.TryGetValue("BillingAddressRecipient", out DocumentField BillingAddressRecipientField))
                {
                    if (BillingAddressRecipientField.FieldType == DocumentFieldType.String)
                    {
                        string billingAddressRecipient = BillingAddressRecipientField.Value.AsString();
                        model.BillingAddressRecipient = billingAddressRecipient;

                    }
                }
                if (document.Fields.TryGetValue("VendorAddress", out DocumentField VendorAddressField))
                {
                    if (VendorAddressField.FieldType == DocumentFieldType.String)
                    {
                        string vendorAddress = VendorAddressField.Value.AsString();
                        model.VendorAddress = vendorAddress;

                    }
                }
                if (document.Fields.TryGetValue("VendorAddressRecipient", out DocumentField VendorAddressRecipientField))
                {
                    if (VendorAddressRecipientField.FieldType == DocumentFieldType.String)
                    {
                        string vendorAddressRecipient = VendorAddressRecipientField.Value.AsString();
                        model.VendorAddressRecipient = vendorAddressRecipient;

                    }
                }
                if (document.Fields.TryGetValue("CustomerAddress", out DocumentField CustomerAddressField))
                {
                    if (CustomerAddressField.FieldType == DocumentFieldType.String)
                    {
                        string customerAddress = CustomerAddressField.Value.AsString();
                        model.CustomerAddress = customerAddress;

                    }
                }
                if (document.Fields.TryGetValue("CustomerAddressRecipient", out DocumentField CustomerAddressRecipientField))
                {
                    if (CustomerAddressRecipientField.FieldType == DocumentFieldType.String)
                    {
                        string customerAddressRecipient = CustomerAddressRecipientField.Value.AsString();
                        model.CustomerAddressRecipient = customerAddressRecipient;

                    }
                }
                if (document.Fields.TryGetValue("BillingAddress", out DocumentField BillingAddressField))
                {
                    if (BillingAddressField.FieldType == DocumentFieldType.String)
                    {
                        string billingAddress = BillingAddressField.Value.AsString();
                        model.BillingAddress = billingAddress;

                    }
                }

                //items
                model.Lines = new List<LineItem>();
               
                // Lines is recreated for every document just before this lookup, so line items
                // come only from the last document. Scalar fields differ: they keep an earlier
                // document's value when a later document lacks them.
                if (document.Fields.TryGetValue("Items", out DocumentField itemsField))
                {
                    
                    // An Items field of any other type leaves Lines as the empty list just
                    // created, not null.
                    if (itemsField.FieldType == DocumentFieldType.List)
                    {


                        // Lines are added in the order the service lists the items.
                        foreach (var item in itemsField.Value.AsList())
                        {
                            LineItem line = new LineItem();
                            
                            // Only dictionary items become lines; other item types are skipped and
                            // add no empty line.
                            if (item.FieldType == DocumentFieldType.Dictionary)
                            {
                                // Each line field is looked up by name in this item's own
                                // dictionary; a missing or differently typed field leaves that
                                // LineItem property at its default.
                                IReadOnlyDictionary<string, DocumentField> fields = item.Value.AsDictionary();
                                

                                if (fields.TryGetValue("Description", out DocumentField descriptionField))
                                {
                                    if (descriptionField.FieldType == DocumentFieldType.String)
                                    {
                                        string description = descriptionField.Value.AsString();
                                        line.Descripcion = description;
                                    }
                                }


                                // Amount maps to Total, the line amount the service returns, not
                                // computed from Quantity times UnitPrice.
                                if (fields.TryGetValue("Amount", out DocumentField totalField))
                                {
                                    if (totalField.FieldType == DocumentFieldType.Currency)
                                    {
                                        CurrencyValue total = totalField.Value.AsCurrency();
                                        // Only the numeric amount is kept; the currency symbol or
                                        // code is dropped.
                                        line.Total =total.Amount;
                                    }
                                }

                                if (fields.TryGetValue("Quantity", out DocumentField quantityField))
                                {
                                    // Quantity is read only as a double; other types leave
                                    // Cantidad at 0.
                                    if (quantityField.FieldType == DocumentFieldType.Double)
                                    {
                                        double quantity = quantityField.Value.AsDouble();
                                        line.Cantidad= quantity;
                                    }
                                }

                                if (fields.TryGetValue("UnitPrice", out DocumentField unitPriceField))
                                {
                                    if (unitPriceField.FieldType == DocumentFieldType.Currency)
                                    {
                                        CurrencyValue unitPrice = unitPriceField.Value.AsCurrency();
                                        line.ImporteUnitario = unitPrice.Amount;
                                    }
                                }
                                

                                if (fields.TryGetValue("ProductCode", out DocumentField productCodeField))
                                {
                                    if (productCodeField.FieldType == DocumentFieldType.String)
                                    {
                                        string productCode = productCodeField.Value.AsString();
                                        line.Codigo =productCode;
                                    }
                                }

                                // The unit text is stored as read in Unidades, with no mapping to
                                // a fixed set of units.
                                if (fields.TryGetValue("Unit", out DocumentField productUnitField))
                                {
                                    if (productUnitField.FieldType == DocumentFieldType.String)
                                    {
                                        string productUnit = productUnitField.Value.AsString();
                                        line.Unidades = productUnit;
                                    }
                                }


                                // Uses the same offset-dropping conversion as the invoice-level
                                // dates.
                                if (fields.TryGetValue("Date", out DocumentField ProductDateField))
                                {
                                    if (ProductDateField.FieldType == DocumentFieldType.Date)
                                    {
                                        DateTimeOffset productDate = ProductDateField.Value.AsDate();
                                        line.Fecha=productDate.DateTime;
                                    }
                                }
                                if (fields.TryGetValue("Tax", out DocumentField taxField))
                                {
                                    if (taxField.FieldType == DocumentFieldType.Currency)
                                    {
                                        CurrencyValue tax = taxField.Value.AsCurrency();
                                        // Tax maps to ImporteIva as an amount, not a rate.
                                        line.ImporteIva = tax.Amount;
                                    }
                                }
                                
                                // Added even when no field in the item matched, giving a line with
                                // only default values.
                                model.Lines.Add(line);
                               
                            }
                        }
                    }
                }

               

                // Totals are taken as the service reads them; there is no check that SubTotal plus
                // TotalTax equals InvoiceTotal.
                if (document.Fields.TryGetValue("SubTotal", out DocumentField subTotalField))
                {
                    if (subTotalField.FieldType == DocumentFieldType.Currency)
                    {
                        CurrencyValue subTotal = subTotalField.Value.AsCurrency();
                        model.SubTotal=subTotal.Amount;

                    }
                }

               

                // This is the invoice-level tax; the per-line ImporteIva values are not summed
                // into it or compared with it.
                if (document.Fields.TryGetValue("TotalTax", out DocumentField totalTaxField))
                {
                    if (totalTaxField.FieldType == DocumentFieldType.Currency)
                    {
                        CurrencyValue totalTax = totalTaxField.Value.AsCurrency();
                        model.TotalTax = totalTax.Amount;
                    }
                }

                

                // Summary
                if (document.Fields.TryGetValue("InvoiceTotal", out DocumentField invoiceTotalField))
                {
                    // Only Amount is kept, as for every currency field in this method, so a total
                    // in another currency is stored without any marker.
                    if (invoiceTotalField.FieldType == DocumentFieldType.Currency)
                    {
                        CurrencyValue invoiceTotal = invoiceTotalField.Value.AsCurrency();
                        model.InvoiceTotal =  invoiceTotal.Amount;

                    }
                }
               // Stored on its own and not added to InvoiceTotal.
               if (document.Fields.TryGetValue("PreviousUnpaidBalance", out DocumentField PreviousUnpaidBalanceField))
                {
                    if (PreviousUnpaidBalanceField.FieldType == DocumentFieldType.Currency)
                    {
                        CurrencyValue PreviousUnpaidBalance = PreviousUnpaidBalanceField.Value.AsCurrency();
                        model.PreviousUnpaidBalance = PreviousUnpaidBalance.Amount;

                    }
                }

            }
            // When Documents is empty, only content, paragraphs, pages, tables and pairs are set,
            // and Lines stays null.
            return model;
        }

    }
}
