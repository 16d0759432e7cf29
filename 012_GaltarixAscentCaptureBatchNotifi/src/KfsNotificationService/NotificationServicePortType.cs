namespace Galtarix.AscentCapture.BatchNotification.KfsNotificationService {
    using System.Xml.Serialization;
    using System;
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://notification.wsc.kfs.galtarix.com", ConfigurationName="KfsNotificationService.NotificationServicePortType")]
    public interface NotificationServicePortType {
        
        [System.ServiceModel.OperationContractAttribute(Action="urn:sendNotification", ReplyAction="urn:sendNotificationResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(WscRequest))]
        [return: System.ServiceModel.MessageParameterAttribute(Name="return")]
        sendNotificationResponse sendNotification(sendNotificationRequest request);
    }
}
