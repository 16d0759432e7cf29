/*
 * These are client-side types for a SOAP notification service used through WCF. NotificationField
 * is one name and value pair, serialized in the service's schema namespace;
 * sendNotificationRequest and sendNotificationResponse are the wrapped message bodies of the
 * sendNotification operation. NotificationServicePortTypeClient wraps a caller's
 * NotificationRequest in a sendNotificationRequest, sends it over the ClientBase channel built
 * from the caller's binding and endpoint address, and discards the response, which has no content.
 */
namespace Galtarix.AscentCapture.BatchNotification.KfsNotificationService {
    using System.Xml.Serialization;
    
    
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://notification.kfs.galtarix.com/xsd")]
    public partial class NotificationField : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string nameField;
        
        private string valueField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=0)]
        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
                // PropertyChanged is raised on every set, even when the new value equals the old
                // one.
                this.RaisePropertyChanged("name");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true, Order=1)]
        public string value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
                this.RaisePropertyChanged("value");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        /// <summary>
        /// The handler is copied to a local first, so a subscriber removed between the null check
        /// and the call cannot cause a null reference.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.ServiceModel.MessageContractAttribute(WrapperName="sendNotification", WrapperNamespace="http://notification.wsc.kfs.galtarix.com", IsWrapped=true)]
    public partial class sendNotificationRequest {
        
        /// <summary>
        /// With IsNullable set, a null request is sent as an element marked xsi:nil rather than
        /// being left out.
        /// </summary>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://notification.wsc.kfs.galtarix.com", Order=0)]
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true)]
        public NotificationRequest request;
        
        public sendNotificationRequest() {
        }
        
        public sendNotificationRequest(NotificationRequest request) {
            this.request = request;
        }
    }
    
    [System.ServiceModel.MessageContractAttribute(WrapperName="sendNotificationResponse", WrapperNamespace="http://notification.wsc.kfs.galtarix.com", IsWrapped=true)]
    public partial class sendNotificationResponse {
        
        /// <summary>
        /// The response has no members, so the call returns nothing beyond completing or throwing.
        /// </summary>
        public sendNotificationResponse() {
        }
    }
    
    public partial class NotificationServicePortTypeClient : System.ServiceModel.ClientBase<NotificationServicePortType>, NotificationServicePortType {
        
        public NotificationServicePortTypeClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        /// <summary>
        /// The explicit interface method is the one that goes over the channel; the public overload
        /// below calls it through a cast.
        /// </summary>
        sendNotificationResponse NotificationServicePortType.sendNotification(sendNotificationRequest request) {
            return base.Channel.sendNotification(request);
        }
        
        public void sendNotification(NotificationRequest request) {
            // The wrapper must be built here because the channel contract takes and returns
            // message-contract types, not the bare request.
            sendNotificationRequest inValue = new sendNotificationRequest();
            inValue.request = request;
            ((NotificationServicePortType)(this)).sendNotification(inValue);
        }
    }
}
