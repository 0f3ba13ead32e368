using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using Act.UI;

namespace MarshalingData
{
    /// <summary>
    /// Publishes a Service of the host it is loaded in at tcp://localhost:9000/SimpleServer/Service,
    /// where the client reads the current contact's name.
    /// </summary>
    public class ServicePlugin : IPlugin
    {
        private TcpServerChannel channel;
        private Service service;

        public void OnLoad(ActApplication app)
        {
            channel = new TcpServerChannel(9000);
            ChannelServices.RegisterChannel(channel, false);
            service = new Service(app);
            RemotingServices.Marshal(service, "SimpleServer/Service");
        }

        public void OnUnLoad()
        {
            RemotingServices.Disconnect(service);
            ChannelServices.UnregisterChannel(channel);
        }
    }
}
