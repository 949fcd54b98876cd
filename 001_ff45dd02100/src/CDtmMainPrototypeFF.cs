namespace JALDETO.DtmMainPrototypes
{
    using System;
    using System.Collections.Generic;
    using MIDETRA.DTM.DeviceDTM.Business;
    using MIDETRA.DTM.FDT.Runtime;
    using MIDETRA.DTM.FDT.Runtime.Comm;
    using MIDETRA.DTM.Global.Tracing;
    using MIDETRA.DTM.Model.CommunicationModel;

    /// <summary>
    /// Base of the main class of an FF device DTM, the class the frame application creates. It builds
    /// the run-time context from the installation folder (FF protocol factory, FF data model, FF H1
    /// protocol, model database) and offers the frame the initialisation of a new device instance
    /// or the load of a stored one, the hand-over of the FF H1 channel, and the reading (upload) and
    /// writing (download) of the device objects of the model database.
    /// </summary>
    public abstract class CDtmMainPrototypeFF : ITracer
    {
        private readonly CFFProtocolFactory m_ProtocolFactory = new CFFProtocolFactory();
        private readonly CRTContext m_RTContext;
        private readonly CRTCommProtocol m_Protocol;
        private IRTCommChannel m_Channel = null;
        private ITracer m_FrameTracer = null;

        protected CDtmMainPrototypeFF(string installationPath)
        {
            m_RTContext = new CRTContext(installationPath, this);
            m_RTContext.DataModel = m_ProtocolFactory.CreateDataModelObject(m_RTContext);
            m_Protocol = m_ProtocolFactory.CreateCommProtocolObject();
        }

        public CRTContext RTContext
        {
            get { return m_RTContext; }
        }

        public abstract void AboutDialog();

        /// <summary>The frame's receiver of the DTM's logged errors and traces; without one they are dropped.</summary>
        public ITracer FrameTracer
        {
            set { m_FrameTracer = value; }
        }

        /// <summary>A new device instance: its bus address and tags, as the frame knows them.</summary>
        public void InitNew(int nodeAddress, int selector, string pdTag, string vfdTag)
        {
            CRTDtmInit init = new CRTDtmInit();
            init.NodeName = pdTag;
            init.NodeId = nodeAddress;
            init.Selector = selector;
            init.VfdTag = vfdTag;
            ((CDtmDataModel)m_RTContext.DataModel).InitNew(init);
        }

        /// <summary>A stored device instance: its data by parameter name, as the frame kept it.</summary>
        public void Load(CRTPropertyBag propertyBag)
        {
            ((CDtmDataModel)m_RTContext.DataModel).ReadFromPropBag(propertyBag);
        }

        /// <summary>The FF H1 channel the frame hands over.</summary>
        public void SetCommunication(IRTCommChannel channel)
        {
            m_Channel = channel;
        }

        /// <summary>The device objects of the model database, with their values and the status of their last transaction.</summary>
        public CCommandList Commands
        {
            get { return ((CDtmDataModel)m_RTContext.DataModel).CommunicationModule.Commands; }
        }

        /// <summary>
        /// Reads every device object in one session; False where the session fails or an object's
        /// status holds a transport error or an FF error class and code.
        /// </summary>
        public bool Upload()
        {
            return Transact(Commands, false);
        }

        /// <summary>Writes the values of one device object; False as for Upload.</summary>
        public bool Download(CCommand command)
        {
            return Transact(new CCommand[] { command }, true);
        }

        private bool Transact(IEnumerable<CCommand> commands, bool download)
        {
            CDtmCommController controller = new CDtmCommController(m_RTContext, m_Protocol, m_Channel);
            if (!controller.Connect())
                return false;
            bool ok = true;
            foreach (CCommand command in commands)
                ok &= controller.Transact(m_ProtocolFactory.CreateCommandObject(command, download, m_RTContext, null))
                      && command.Status.CommunicationError == 0 && Array.TrueForAll(command.Status.RespCodes, code => code == 0);
            return controller.Disconnect() && ok;
        }

        void ITracer.ReportMessage(string astrMessage, ITracer.RTSeverity aSeverity)
        {
            if (m_FrameTracer != null) m_FrameTracer.ReportMessage(astrMessage, aSeverity);
        }

        void ITracer.ReportException(Exception ex)
        {
            if (m_FrameTracer != null) m_FrameTracer.ReportException(ex);
        }
    }
}
