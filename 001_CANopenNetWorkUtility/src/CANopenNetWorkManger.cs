/*
 * Builds, saves, runs and closes CANopen networks for the configuration tool. A network comes
 * either from the user through CreateNetwork or from an XML project through CreateNetWorks. Both
 * put a tree with a master node and a slave folder into the main form's configuration view, and
 * record the network by name in m_CANopenNetworks; SaveNetWorks writes the same XML shape back.
 * For run mode, EnterRunMode calls buildnetwork, which exports each port to an EDS file and loads
 * it into the acoapi library. StartAllNetWork must come after it, since it opens the CAN port
 * through the master handle that buildnetwork creates, then starts the network. m_CurrentNetWork
 * is shared state: the create and build methods set it, and OnRecvPDOEvent and EnterRunMode read
 * it.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace CANopenNetWork_Utility
{
	public class CANopenNetWorkManger
	{
		/// <summary>
		/// Port manager shared with the rest of the tool; its mainForm supplies every tree view,
		/// menu handler and log list used here.
		/// </summary>
		public CanPortManger m_portManger;

		/// <summary>
		/// Networks keyed by their name string; Hashtable.Add throws on a second network with the
		/// same name.
		/// </summary>
		public Hashtable m_CANopenNetworks = new Hashtable();

		/// <summary>
		/// The network most recently created, loaded or built; the run-time PDO counter updates
		/// this one, whatever handle the event came on.
		/// </summary>
		public CANopenNetwork m_CurrentNetWork;

		public CanTreeNode m_CurrentNetworkNode;

		public int delIndex;

		public CanPort masterPort;

		public CANopenNetWorkManger(CanPortManger portManger)
		{
			m_portManger = portManger;
		}

		/// <summary>
		/// Returns null when no network has that name; SaveNetWorks relies on tree node text
		/// matching these keys.
		/// </summary>
		public CANopenNetwork GetCANopenNetwork(string networkName)
		{
			if (m_CANopenNetworks.Contains(networkName))
			{
				return (CANopenNetwork)m_CANopenNetworks[networkName];
			}
			return null;
		}

		/// <summary>
		/// Follows the node's port to the network it belongs to; the node must carry a port.
		/// </summary>
		public CANopenNetwork GetCANopenNetwork(CanTreeNode canNode)
		{
			return canNode.canPort.m_CANopenNetWork;
		}

		/// <summary>
		/// createType picks how the master port is made: 0 from default settings in info, 1 by
		/// importing info.m_EDSFileName, 2 with the PDO and SDO counts and options from info. Any
		/// other value leaves canPort null, so the common wiring after the switch throws.
		/// </summary>
		public CANopenNetwork CreateNetwork(int createType, NewNetWorkInfo info)
		{
			CANopenNetwork network = new CANopenNetwork();
			m_CurrentNetWork = network;
			// The network root gets Run and Remove menus; its two children, the master node and
			// the slave folder, are built next and added to the view before the port exists.
			CanTreeNode networkNode = new CanTreeNode();
			networkNode.ContextMenuStrip = new ContextMenuStrip();
			ToolStripMenuItem runItem = new ToolStripMenuItem("Run");
			runItem.Click += m_portManger.mainForm.menuRun_Click;
			ToolStripMenuItem removeItem = new ToolStripMenuItem("Remove the network");
			removeItem.Click += m_portManger.mainForm.menuRemoveNetwork_Click;
			networkNode.ContextMenuStrip.Items.Add(runItem);
			networkNode.ContextMenuStrip.Items.Add(removeItem);
			networkNode.Text = info.m_netWorkName;
			networkNode.nodeType = CanTreeNode.treeNodeType.Network;
			CanTreeNode masterNode = new CanTreeNode("Master Node");
			masterNode.ContextMenuStrip = new ContextMenuStrip();
			ToolStripMenuItem importItem = new ToolStripMenuItem();
			importItem.Text = "Import EDS File";
			importItem.Click += m_portManger.mainForm.menuImportEDSFile_Click;
			ToolStripMenuItem exportItem = new ToolStripMenuItem();
			exportItem.Text = "Export EDS File";
			exportItem.Click += m_portManger.mainForm.menuExportEDSFile_Click;
			masterNode.ContextMenuStrip.Items.Add(importItem);
			masterNode.ContextMenuStrip.Items.Add(exportItem);
			CanTreeNode slavesNode = new CanTreeNode("Slave Nodes");
			slavesNode.ContextMenuStrip = new ContextMenuStrip();
			ToolStripMenuItem addSlaveItem = new ToolStripMenuItem();
			addSlaveItem.Text = "Add Slave Node";
			addSlaveItem.Click += m_portManger.mainForm.menuAddSlaveNode_Click;
			ToolStripMenuItem addSlaveFromEDSItem = new ToolStripMenuItem();
			addSlaveFromEDSItem.Text = "Add Slave Node From EDS File";
			addSlaveFromEDSItem.Click += m_portManger.mainForm.menuImportEDSFile_Click;
			slavesNode.ContextMenuStrip.Items.Add(addSlaveItem);
			slavesNode.ContextMenuStrip.Items.Add(addSlaveFromEDSItem);
			slavesNode.nodeType = CanTreeNode.treeNodeType.SlaveNodes;
			networkNode.Nodes.Add(masterNode);
			networkNode.Nodes.Add(slavesNode);
			m_portManger.mainForm.treeViewConfiguretion.Nodes.Add(networkNode);
			CanPort canPort = null;
			switch (createType)
			{
			case 0:
			{
				NewPortInfo portInfo = default(NewPortInfo);
				portInfo.port_Name = "MasterNode";
				portInfo.port_WhoAMI = Objdict.WhoAmI.Master;
				portInfo.port_ID = info.m_masterNodeId;
				portInfo.baudrate = info.m_baudRate;
				canPort = m_portManger.CreateCanPort(masterNode, portInfo);
				canPort.m_Device = info.m_masterDevice;
				// GetFullPath(".\\") is the current working directory with a trailing separator,
				// so a network named Line1 gets "<cwd>\EDSFiles\Line1_master.EDS". buildnetwork
				// writes its files next to the executable instead.
				canPort.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(".\\") + "EDSFiles\\" + info.m_netWorkName + "_master.EDS";
				break;
			}
			case 1:
				// The port gets its node ID before the import resolves the file's $NODEID values.
				masterNode.canPort = new CanPort();
				masterNode.canPort.m_nodeID = info.m_masterNodeId;
				// The EDS file decides the rest of the port; baud rate, device and node ID from
				// info are applied afterwards, so they replace whatever the import set.
				canPort = m_portManger.CreateCanPort(masterNode, info.m_EDSFileName);
				canPort.m_baudRate = info.m_baudRate;
				canPort.m_Device = info.m_masterDevice;
				canPort.m_nodeID = info.m_masterNodeId;
				break;
			case 2:
			{
				NewPortInfo portInfo;
				portInfo = default(NewPortInfo);
				portInfo.port_Name = "MasterNode";
				portInfo.port_WhoAMI = Objdict.WhoAmI.Master;
				portInfo.port_ID = info.m_masterNodeId;
				portInfo.baudrate = info.m_baudRate;
				// PDO and SDO counts go into the port description here, and are also copied onto
				// the port below.
				portInfo.RPDOCount = info.m_receivePDOCount;
				portInfo.TPDOCount = info.m_TransPDOCount;
				portInfo.SDOClientCount = info.m_sdoClientCount;
				portInfo.SDOServerCount = info.m_sdoServerCount;
				portInfo.isGenSYNC = info.m_isGenSYNC;
				// Node guarding is set only when requested; otherwise netWorkManager keeps its
				// default.
				if (info.m_isNodeGuard)
				{
					portInfo.netWorkManager = Objdict.NetWorkManger.NodeGuard;
				}
				masterNode.canPort = canPort;
				canPort = m_portManger.CreateCanPort(masterNode, portInfo);
				canPort.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(".\\") + "EDSFiles\\" + info.m_netWorkName + "_master.EDS";
				canPort.m_Device = info.m_masterDevice;
				m_CurrentNetWork = network;
				m_CurrentNetWork.m_NetWorkNode = networkNode;
				m_CurrentNetWork.m_NetWorkNode.canPort = canPort;
				masterNode.canPort.m_CANopenNetWork = network;
				m_CurrentNetWork.MasterCanPort = canPort;
				m_CurrentNetWork.MasterCanPort.m_rpdoCount = info.m_receivePDOCount;
				m_CurrentNetWork.MasterCanPort.m_tpdoCount = info.m_TransPDOCount;
				m_CurrentNetWork.MasterCanPort.sdoClientCount = info.m_sdoClientCount;
				m_CurrentNetWork.MasterCanPort.sdoServerCount = info.m_sdoServerCount;
				m_portManger.mainForm.treeViewConfiguretion.SelectedNode = networkNode;
				break;
			}
			}
			// Wiring shared by all three create types: the port is marked master, made the
			// manager's master port, and linked both ways with the network and its tree nodes.
			canPort.whoAmI = Objdict.WhoAmI.Master;
			m_portManger.m_MasterCanPort = canPort;
			canPort.m_CANopenNetWork = m_CurrentNetWork;
			masterNode.canPort = canPort;
			m_CurrentNetWork.m_MasterNode = masterNode;
			m_CurrentNetWork.m_NetWorkNode = networkNode;
			m_CurrentNetWork.MasterCanPort = canPort;
			m_CurrentNetWork.m_SlavesNode = slavesNode;
			m_CurrentNetWork.m_NetWorkName = info.m_netWorkName;
			m_CurrentNetWork.MasterCanPort.m_Device = info.m_masterDevice;
			// The node ID from info is set last, just before it becomes the key in
			// UsedCanPortsHashtable, so CheckNetWorkSetting can catch a slave using the master's
			// ID.
			m_CurrentNetWork.MasterCanPort.m_nodeID = info.m_masterNodeId;
			m_CurrentNetWork.m_NetWorkNode = canPort.CanPortTreeRoot;
			networkNode.canPort = canPort;
			m_CurrentNetWork.UsedCanPortsHashtable.Add(canPort.m_nodeID, canPort);
			// A name already in use throws here, after the tree nodes were added to the view.
			m_CANopenNetworks.Add(info.m_netWorkName, m_CurrentNetWork);
			return m_CurrentNetWork;
		}

		/// <summary>
		/// Reads a project file and rebuilds every network, port and object dictionary entry in it.
		/// Elements are handled in document order, and each one attaches to the last network, port
		/// or index read, so the nesting in the file decides the ownership. Returns false on any
		/// exception or on a duplicate port key.
		/// </summary>
		public bool CreateNetWorks(string XMLFileName)
		{
			CanPort canPort = null;
			CanTreeNode node = null;
			CANopenNetwork network = null;
			CanTreeNode parentNode = null;
			XmlTextReader xmlTextReader = null;
			try
			{
				xmlTextReader = new XmlTextReader(XMLFileName);
				// With no resolver the reader fetches no external DTDs or entities.
				xmlTextReader.XmlResolver = null;
				while (xmlTextReader.Read())
				{
					switch (xmlTextReader.NodeType)
					{
					case XmlNodeType.Element:
						if (xmlTextReader.Name == "CANopenNetWork")
						{
							// A CANopenNetWork element starts a new network and makes it current;
							// the canport elements that follow belong to it.
							network = new CANopenNetwork();
							network.m_NetWorkName = xmlTextReader["name"];
							network.m_NetWorkNode = new CanTreeNode(network.m_NetWorkName);
							network.m_NetWorkNode.nodeType = CanTreeNode.treeNodeType.Network;
							m_CurrentNetWork = network;
							m_CurrentNetworkNode = network.m_NetWorkNode;
							// A repeated network name throws here, which the catch turns into a
							// false result.
							m_CANopenNetworks.Add(network.m_NetWorkName, network);
							m_CurrentNetWork.m_MasterNode = new CanTreeNode();
							m_CurrentNetWork.m_MasterNode.Text = "Master ObjDict";
							m_CurrentNetWork.m_MasterNode.nodeType = CanTreeNode.treeNodeType.portRoot;
							m_CurrentNetWork.m_SlavesNode = new CanTreeNode();
							m_CurrentNetWork.m_SlavesNode.nodeType = CanTreeNode.treeNodeType.SlaveNodes;
							m_CurrentNetWork.m_SlavesNode.Text = "Slave Nodes";
							// Only the slave folder and the network root get menus here; the
							// master node's menu is added when its canport element is read.
							m_CurrentNetWork.m_SlavesNode.ContextMenuStrip = new ContextMenuStrip();
							ToolStripMenuItem addSlaveItem = new ToolStripMenuItem();
							addSlaveItem.Text = "Add Slave Node";
							addSlaveItem.Click += m_portManger.mainForm.menuAddSlaveNode_Click;
							ToolStripMenuItem addSlaveFromEDSItem = new ToolStripMenuItem();
							addSlaveFromEDSItem.Text = "Add Slave Node From EDS File";
							addSlaveFromEDSItem.Click += m_portManger.mainForm.menuImportEDSFile_Click;
							m_CurrentNetWork.m_SlavesNode.ContextMenuStrip.Items.Add(addSlaveItem);
							m_CurrentNetWork.m_SlavesNode.ContextMenuStrip.Items.Add(addSlaveFromEDSItem);
							m_CurrentNetWork.m_NetWorkNode.ContextMenuStrip = new ContextMenuStrip();
							m_CurrentNetWork.m_NetWorkNode.ContextMenuStrip.Items.Add("Run", null, m_portManger.mainForm.menuRun_Click);
							m_CurrentNetWork.m_NetWorkNode.ContextMenuStrip.Items.Add("Remove the network", null, m_portManger.mainForm.menuRemoveNetwork_Click);
							m_CurrentNetWork.m_NetWorkNode.Nodes.Add(m_CurrentNetWork.m_MasterNode);
							m_CurrentNetWork.m_NetWorkNode.Nodes.Add(m_CurrentNetWork.m_SlavesNode);
							m_portManger.mainForm.treeViewConfiguretion.Nodes.Add(m_CurrentNetWork.m_NetWorkNode);
						}
						else if (xmlTextReader.Name == "canport")
						{
							canPort = new CanPort();
							canPort.m_CANopenNetWork = m_CurrentNetWork;
							canPort.m_Name = xmlTextReader["name"];
							// Convert.ToByte turns a missing node_ID into 0 and throws on a value
							// above 255, which ends the load with false.
							canPort.m_nodeID = Convert.ToByte(xmlTextReader["node_ID"]);
							m_CurrentNetWork.UsedCanPortsHashtable.Add(canPort.m_nodeID, canPort);
							// Any who_am_I value other than "Slave", a missing one included, makes
							// a master; when a network has several, the last one read stays the
							// manager's master port.
							if (xmlTextReader["who_am_I"] == "Slave")
							{
								canPort.whoAmI = Objdict.WhoAmI.Slave;
								node = new CanTreeNode(canPort.m_Name);
								m_CurrentNetWork.m_SlavesNode.Nodes.Add(node);
								node.ContextMenuStrip = new ContextMenuStrip();
								ToolStripMenuItem importItem = new ToolStripMenuItem();
								importItem.Text = "Import EDS File";
								importItem.Click += m_portManger.mainForm.menuImportEDSFile_Click;
								ToolStripMenuItem exportItem = new ToolStripMenuItem();
								exportItem.Text = "Export EDS File";
								exportItem.Click += m_portManger.mainForm.menuExportEDSFile_Click;
								ToolStripMenuItem removePortItem = new ToolStripMenuItem();
								removePortItem.Text = "Remove the selected CAN port";
								removePortItem.Click += m_portManger.mainForm.Menu_Remove_Node_Click;
								node.ContextMenuStrip.Items.Add(importItem);
								node.ContextMenuStrip.Items.Add(exportItem);
								node.ContextMenuStrip.Items.Add(removePortItem);
							}
							else
							{
								canPort.whoAmI = Objdict.WhoAmI.Master;
								m_portManger.m_MasterCanPort = canPort;
								node = m_CurrentNetWork.m_MasterNode;
								canPort.m_Device = xmlTextReader["device"];
								// A missing baudrate converts to 0 rather than failing.
								canPort.m_baudRate = Convert.ToInt32(xmlTextReader["baudrate"]);
								m_CurrentNetWork.MasterCanPort = canPort;
								node.ContextMenuStrip = new ContextMenuStrip();
								ToolStripMenuItem masterImportItem = new ToolStripMenuItem();
								masterImportItem.Text = "Import EDS File";
								masterImportItem.Click += m_portManger.mainForm.menuImportEDSFile_Click;
								ToolStripMenuItem masterExportItem = new ToolStripMenuItem();
								masterExportItem.Text = "Export EDS File";
								masterExportItem.Click += m_portManger.mainForm.menuExportEDSFile_Click;
								node.ContextMenuStrip.Items.Add(masterImportItem);
								node.ContextMenuStrip.Items.Add(masterExportItem);
							}
							// The port is attached to its tree node before CreateObjDict gets the
							// node.
							node.canPort = canPort;
							m_portManger.CreateObjDict(node);
							// For a port named Drive1 the path is "<cwd>\EDSFiles\Drive1.EDS".
							canPort.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(".\\") + "EDSFiles\\" + canPort.m_Name + ".EDS";
							node.nodeType = CanTreeNode.treeNodeType.portRoot;
							node.Name = canPort.m_Name;
							canPort.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(".\\") + "EDSFiles\\" + canPort.m_Name + ".EDS";
							node.Text = node.Name;
							// The port key is name, dash, node ID, as in "Drive1-5". On a clash
							// the load stops with false, and the network, tree nodes and table
							// entries made so far are kept.
							if (m_portManger.m_ports.ContainsKey(node.Name + "-" + canPort.m_nodeID))
							{
								MessageBox.Show("Invalid port name. The port " + node.Name + " has been created", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
								xmlTextReader.Close();
								return false;
							}
							node.m_NodeView = m_portManger.mainForm.port_ConfigView;
							canPort.CanPortTreeRoot = node;
							// The port is made current before the segment lookups that follow,
							// which pass m_portManger only an index, never a port.
							m_portManger.current_CanPort = canPort;
							parentNode = node;
							// Segment 0x1000 is cleared, so the indexes that follow fill it
							// only from the file.
							CanTreeNode segmentNode = m_portManger.GetSegMenetNode(0x1000);
							segmentNode.Nodes.Clear();
						}
						else if (xmlTextReader.Name == "index")
						{
							// The value attribute is hex with a two-character prefix: "0x1A00"
							// becomes "1A00", read in base 16 as 6656. A missing attribute throws
							// and ends the load.
							ushort index = Convert.ToUInt16(xmlTextReader["value"].Substring(2), 16);
							parentNode = m_portManger.GetSegMenetNode(index);
							node = new CanTreeNode(xmlTextReader["name"]);
							node.nodeType = CanTreeNode.treeNodeType.main_index;
							node.var_Index = Convert.ToUInt16(xmlTextReader["value"].Substring(2), 16);
							node.var_Type = Convert.ToInt32(xmlTextReader["type"]);
							// The new index becomes the parent for the subindex elements that
							// follow it.
							parentNode.Nodes.Add(node);
							parentNode = node;
							parentNode.ContextMenuStrip = new ContextMenuStrip();
							// Example: 0x1A00 is inside 0x1400-0x1BFF but in neither parameter
							// range, so it gets Add Mapping Variable; 0x1800 gets PDO Parameter
							// Configuration. Both get Remove this PDO.
							if (parentNode.var_Index >= 0x1400 && parentNode.var_Index <= 0x1BFF)
							{
								// The parameter ranges, 0x1400-0x15FF and 0x1800-0x19FF, get the
								// PDO parameter menu; the mapping ranges get the mapping menu.
								if (parentNode.var_Index <= 0x15FF || (parentNode.var_Index >= 0x1800 && parentNode.var_Index <= 0x19FF))
								{
									ToolStripMenuItem configPDOItem = new ToolStripMenuItem("PDO Parameter Configuration");
									configPDOItem.Click += m_portManger.menu_ConfigPDOParameter_Click;
									parentNode.ContextMenuStrip.Items.Add(configPDOItem);
								}
								else
								{
									ToolStripMenuItem addMappingItem = new ToolStripMenuItem("Add Mapping Variable");
									addMappingItem.Click += m_portManger.menu_Add_SubIndex_Click;
									parentNode.ContextMenuStrip.Items.Add(addMappingItem);
								}
								ToolStripMenuItem removePDOItem = new ToolStripMenuItem("Remove this PDO");
								removePDOItem.Click += m_portManger.menu_Remove_Click;
								parentNode.ContextMenuStrip.Items.Add(removePDOItem);
							}
							else if (parentNode.var_Index >= 0x1200 && parentNode.var_Index <= 0x12FF)
							{
								ToolStripMenuItem removeSDOItem = new ToolStripMenuItem("Remove this SDO");
								removeSDOItem.Click += m_portManger.menu_Remove_Click;
								parentNode.ContextMenuStrip.Items.Add(removeSDOItem);
							}
							else if (parentNode.var_Index >= 0x2000 && parentNode.var_Index < 0x6000)
							{
								ToolStripMenuItem removeMappingItem = new ToolStripMenuItem("Remove this Mapping");
								removeMappingItem.Click += m_portManger.menu_Remove_Click;
								parentNode.ContextMenuStrip.Items.Add(removeMappingItem);
								// A datatype is read only for record entries in this area.
								if (parentNode.var_Type == Objdict.RECORD)
								{
									parentNode.var_DataType = Convert.ToInt32(xmlTextReader["datatype"]);
								}
							}
							// Runs once for each index read, after its node and menu are in place.
							m_portManger.ConfigPortInfor(Convert.ToInt32(xmlTextReader["value"].Substring(2), 16));
						}
						else if (xmlTextReader.Name == "subindex")
						{
							node = new CanTreeNode(xmlTextReader["name"]);
							node.nodeType = CanTreeNode.treeNodeType.subindex;
							node.var_Index = parentNode.var_Index;
							// The subindex number is the node's position under its index, not a
							// value from the file: the first subindex read is 0 and the third is
							// 2.
							node.var_SubIndex = (byte)parentNode.Nodes.Count;
							node.Name = node.var_SubIndex.ToString();
							parentNode.Nodes.Add(node);
							// Reads the child elements of this subindex. AccessType ends the inner
							// loop, so it must be the last of the three; an element placed after
							// it would be read by the outer loop.
							while (xmlTextReader.Read())
							{
								if (xmlTextReader.NodeType == XmlNodeType.Element)
								{
									if (xmlTextReader.Name == "DataType")
									{
										// Read moves to the text node, so Value is the element's
										// content.
										xmlTextReader.Read();
										node.var_DataType = Convert.ToInt32(xmlTextReader.Value);
									}
									if (xmlTextReader.Name == "DataValue")
									{
										xmlTextReader.Read();
										node.var_Value = Convert.ToInt64(xmlTextReader.Value);
									}
									else if (xmlTextReader.Name == "AccessType")
									{
										xmlTextReader.Read();
										node.var_Access = (Objdict.Access)Convert.ToInt32(xmlTextReader.Value);
										break;
									}
								}
							}
						}
						break;
					}
				}
				xmlTextReader.Close();
				// With nothing selected yet, the root of the last network read becomes the current
				// tree node.
				if (m_portManger.CurrentTreeNode == null)
				{
					m_portManger.CurrentTreeNode = m_CurrentNetWork.m_NetWorkNode;
				}
			}
			catch
			{
				// A parse error, bad number, missing attribute or duplicate key lands here; the
				// reader is closed and whatever was built before the error stays in place.
				if (xmlTextReader != null)
				{
					xmlTextReader.Close();
				}
				return false;
			}
			return true;
		}

		/// <summary>
		/// Writes every network, in the order of the tree, in the form CreateNetWorks reads. The
		/// built-in data types (below 0x40) are left out, as CreateObjDict makes them again.
		/// Returns false on any exception.
		/// </summary>
		public bool SaveNetWorks(string XMLFileName)
		{
			XmlTextWriter xmlTextWriter = null;
			try
			{
				xmlTextWriter = new XmlTextWriter(XMLFileName, System.Text.Encoding.UTF8);
				xmlTextWriter.Formatting = Formatting.Indented;
				xmlTextWriter.WriteStartElement("CANopenNetWorks");
				// Networks are found through the text of each root node in the view, so a root
				// whose text matches no key gives a null network and the save fails.
				foreach (TreeNode networkNode in m_portManger.mainForm.treeViewConfiguretion.Nodes)
				{
					CANopenNetwork network = GetCANopenNetwork(networkNode.Text);
					xmlTextWriter.WriteStartElement("CANopenNetWork");
					xmlTextWriter.WriteAttributeString("name", network.m_NetWorkName);
					WriteCanPort(xmlTextWriter, network.MasterCanPort);
					// The master is written first, then the slaves in tree order, the same order
					// CreateNetWorks adds them.
					foreach (CanTreeNode slave in network.m_SlavesNode.Nodes)
					{
						WriteCanPort(xmlTextWriter, slave.canPort);
					}
					xmlTextWriter.WriteEndElement();
				}
				xmlTextWriter.WriteEndElement();
				xmlTextWriter.Close();
			}
			catch
			{
				if (xmlTextWriter != null)
				{
					xmlTextWriter.Close();
				}
				return false;
			}
			return true;
		}

		/// <summary>
		/// One canport element with its indexes; in a subindex AccessType comes last, as
		/// CreateNetWorks reads up to it.
		/// </summary>
		private void WriteCanPort(XmlTextWriter w, CanPort p)
		{
			w.WriteStartElement("canport");
			w.WriteAttributeString("name", p.m_Name);
			w.WriteAttributeString("node_ID", p.m_nodeID.ToString());
			// The enum name is written, so a slave reads back as "Slave", the only value
			// CreateNetWorks checks for.
			w.WriteAttributeString("who_am_I", p.whoAmI.ToString());
			w.WriteAttributeString("device", p.m_Device);
			w.WriteAttributeString("baudrate", p.m_baudRate.ToString());
			foreach (CanTreeNode segment in p.CanPortTreeRoot.Nodes)
			{
				foreach (CanTreeNode index in segment.Nodes)
				{
					if (segment.Name == "Data_Type" && index.var_Index < 0x40)
					{
						continue;
					}
					w.WriteStartElement("index");
					// X4 pads to four uppercase hex digits: index 4096 is written "0x1000", which
					// CreateNetWorks parses back by dropping the prefix.
					w.WriteAttributeString("value", "0x" + index.var_Index.ToString("X4"));
					w.WriteAttributeString("name", index.Text);
					w.WriteAttributeString("type", index.var_Type.ToString());
					// Written for every index, though CreateNetWorks reads it back only for record
					// entries in 0x2000-0x5FFF.
					w.WriteAttributeString("datatype", index.var_DataType.ToString());
					foreach (CanTreeNode subindex in index.Nodes)
					{
						w.WriteStartElement("subindex");
						w.WriteAttributeString("name", subindex.Text);
						w.WriteElementString("DataType", subindex.var_DataType.ToString());
						// Example: a value of 500 is written as the text "500", which
						// CreateNetWorks reads back with Convert.ToInt64.
						w.WriteElementString("DataValue", Convert.ToInt64(subindex.var_Value).ToString());
						w.WriteElementString("AccessType", ((int)subindex.var_Access).ToString());
						w.WriteEndElement();
					}
					w.WriteEndElement();
				}
			}
			w.WriteEndElement();
		}

		public void OnPostPDO(uint hNode)
		{
		}

		public void OnPostSYNC(uint hNode)
		{
		}

		/// <summary>
		/// This and the two handlers below are registered by buildnetwork for the master's state
		/// events, and each only adds a line to the info list through UIInvoke.
		/// </summary>
		public void OnPreOperational(uint hNode, IntPtr pvArg)
		{
			m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("Notes: Master node enter Pre-Operation mode!"); });
		}

		public void OnOperational(uint hNode, IntPtr pvArg)
		{
			m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("Notes: Master node enter Operation mode!"); });
		}

		public void OnStop(uint hNode, IntPtr pvArg)
		{
			m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("Notes: Master node enter Stop mode!"); });
		}

		/// <summary>
		/// Puts each slave's node ID in UsedCanPortsHashtable and returns false on the first one
		/// held by another port, including a clash with the master.
		/// </summary>
		public bool CheckNetWorkSetting(CANopenNetwork n)
		{
			foreach (CanTreeNode node in n.m_SlavesNode.Nodes)
			{
				// A node ID found with this same port is accepted again, so calling this a second
				// time on an unchanged network still returns true.
				if (n.UsedCanPortsHashtable.ContainsKey(node.canPort.m_nodeID) && n.UsedCanPortsHashtable[node.canPort.m_nodeID] != node.canPort)
				{
					m_portManger.mainForm.txtInfor.Items.Add("Error: Port " + node.canPort.m_Name + "'s nodeis is same with" + ((CanPort)n.UsedCanPortsHashtable[node.canPort.m_nodeID]).m_Name);
					return false;
				}
				// Records the slave as the owner of its ID, where OnRecvPDOEvent looks it up.
				n.UsedCanPortsHashtable[node.canPort.m_nodeID] = node.canPort;
			}
			return true;
		}

		/// <summary>
		/// Counts every received PDO on the master port, and also on the slave whose node ID is in
		/// the COB-ID. Exceptions are swallowed so none escapes into the library's callback.
		/// </summary>
		public void OnRecvPDOEvent(uint hNode, int rpdoIndex, uint cobId, byte bRTR, byte size, IntPtr pData, IntPtr pvArg)
		{
			try
			{
				m_portManger.m_MasterCanPort.PDOMsgCount++;
				m_CurrentNetWork.bPDOActive = true;
				// In the CANopen predefined connection set, the low seven bits of a PDO COB-ID are
				// the node ID: 0x185 & 0x7F is 5. A COB-ID whose low bits match no port is counted
				// only on the master.
				if (m_CurrentNetWork.UsedCanPortsHashtable.Contains((byte)(cobId & 0x7F)))
				{
					CanPort canPort = (CanPort)m_CurrentNetWork.UsedCanPortsHashtable[(byte)(cobId & 0x7F)];
					canPort.PDOMsgCount++;
				}
			}
			catch
			{
			}
		}

		public void OnHearbeatErrorCallBack(uint hNode, byte NodeId, IntPtr pvArg)
		{
			m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("Waring: Heartbeat Error Event occur caused by Node " + NodeId + "!"); });
		}

		private void OnEmcyEvent(uint hNode, byte NodeID, ushort errCode, byte errReg, IntPtr errManufacField, IntPtr pvArg)
		{
			// Convert.ToString(errCode, 16) gives lowercase hex without padding: 0x8130 prints as
			// "8130" and 0x0100 as "100".
			m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("EMCY: Receive EMCY message from Node " + NodeID + ", the error code is 0x" + Convert.ToString(errCode, 16)); });
		}

		/// <summary>
		/// Starts each node as soon as it reports boot-up, through the network that heard it:
		/// hNetwork is the network handle the callback was registered on.
		/// </summary>
		public void OnBootupCallBack(uint hNetwork, byte NodeId, IntPtr pvArg)
		{
			m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("Receive boot up message from Node " + NodeId + "!"); });
			// Non-zero from the library is an error code, explained through
			// Objdict.ErrorCode_Hashtable.
			uint ret = acoapi.acoStartRemoteNode(hNetwork, NodeId);
			if (ret != 0)
			{
				m_portManger.mainForm.UIInvoke(delegate { m_portManger.mainForm.txtInfor.Items.Add("Error: Start Node " + NodeId + "Failed!Error code:0x" + string.Format("{0:X}", ret) + "," + Objdict.ErrorCode_Hashtable[ret]); });
				MessageBox.Show("Error: Start Node " + NodeId + "Failed!Error code:0x" + string.Format("{0:X}", ret) + "," + Objdict.ErrorCode_Hashtable[ret], "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
		}

		/// <summary>
		/// Locks the file and project menus, builds every network, and puts each run-time master
		/// node at the top of the network view. The first build failure returns with the menus left
		/// locked; with no network it returns false at once.
		/// </summary>
		public bool EnterRunMode()
		{
			if (m_CANopenNetworks.Count == 0)
			{
				return false;
			}
			// The file and project menus stay disabled from here on, including when a build below
			// fails.
			m_portManger.mainForm.panelMainView.Enabled = true;
			m_portManger.mainForm.menuFile.Enabled = false;
			m_portManger.mainForm.menuProject.Enabled = false;
			m_portManger.mainForm.menuShowControlView.Enabled = true;
			m_portManger.mainForm.menuShowNodeStateView.Enabled = true;
			// Hashtable order decides which network is built first, and Insert(0) puts each later
			// one above the earlier ones.
			foreach (CANopenNetwork network in m_CANopenNetworks.Values)
			{
				if (!buildnetwork(network))
				{
					return false;
				}
				// A network built by an earlier run keeps its run-time root, so the check keeps it
				// from being added twice.
				if (!m_portManger.mainForm.treeViewNetwork.Nodes.Contains(network.m_rMasterNode))
				{
					m_portManger.mainForm.treeViewNetwork.Nodes.Insert(0, network.m_rMasterNode);
				}
			}
			m_portManger.mainForm.toolTabControl.Controls.Clear();
			m_portManger.mainForm.toolTabControl.Controls.Add(m_portManger.mainForm.pageNetwork);
			m_portManger.mainForm.picRunMode.BringToFront();
			// m_CurrentNetWork is the last network buildnetwork actually built, because a network
			// already built does not change it.
			m_portManger.CurrentTreeNode = m_CurrentNetWork.m_MasterNode;
			m_portManger.mainForm.treeViewNetwork.SelectedNode = m_CurrentNetWork.m_MasterNode;
			return true;
		}

		/// <summary>
		/// Needs m_hMaster from buildnetwork; isNetOpen records the outcome either way.
		/// </summary>
		public bool opennetwork(CANopenNetwork n)
		{
			uint ret = acoapi.acoOpenCANPort(n.m_hMaster, n.MasterCanPort.m_Device, n.MasterCanPort.m_baudRate);
			if (ret != 0)
			{
				n.isNetOpen = false;
				m_portManger.mainForm.txtInfor.Items.Add("Error: Open the " + n.m_NetWorkName + " master node failed");
				return false;
			}
			n.isNetOpen = true;
			return true;
		}

		public bool buildnetwork(CANopenNetwork n)
		{
			// Only a network without a run-time root is built; otherwise it returns true at once.
			// CloseNetWork clears the root, so the next run builds it again. A failure after this
			// point leaves the root set, so a later call skips the build.
			if (n.m_rMasterNode == null)
			{
				m_CurrentNetWork = n;
				// The run-time root is a copy of the master node with no children; it is shown
				// under the network's name and gets the slave copies below.
				m_CurrentNetWork.m_rMasterNode = (CanTreeNode)n.m_MasterNode.Clone();
				m_CurrentNetWork.m_rMasterNode.Nodes.Clear();
				m_CurrentNetWork.m_rMasterNode.Text = n.m_NetWorkName;
				DirectoryInfo directoryInfo = new DirectoryInfo(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "EDSFiles"));
				if (!directoryInfo.Exists)
				{
					directoryInfo = Directory.CreateDirectory(directoryInfo.ToString());
				}
				// For network Line1 with master node ID 1 the file is "<exe
				// dir>\EDSFiles\Line1_1.eds".
				string edsFileName = Path.Combine(directoryInfo.FullName, m_CurrentNetWork.m_NetWorkName + "_" + m_CurrentNetWork.MasterCanPort.m_nodeID + ".eds");
				if (!m_portManger.ExportEDSFile(m_CurrentNetWork.MasterCanPort, edsFileName))
				{
					return false;
				}
				// Event registration runs only for a positive handle. A zero handle fails the build.
				m_CurrentNetWork.m_hMaster = acoapi.acoCreateNode("");
				if (m_CurrentNetWork.m_hMaster > 0)
				{
					// The master's node ID is passed by ref, so the import can change it.
					uint ret = acoapi.acoNodeImportEDS(m_CurrentNetWork.m_hMaster, edsFileName, ref m_CurrentNetWork.MasterCanPort.m_nodeID);
					if (ret == 0)
					{
						m_CurrentNetWork.MasterCanPort.PDOMsgCount = 0;
						m_CurrentNetWork.m_hNetwork = acoapi.acoCreateNetwork(m_CurrentNetWork.m_hMaster);
						// Each callback delegate is kept in a field of the network, so it stays
						// reachable as long as the network object does. Boot-up is registered on
						// the network handle; the other events are registered on the master
						// handle.
						m_CurrentNetWork.HearbeatErrorCallback = OnHearbeatErrorCallBack;
						acoapi.acoRegHeartbeatErrorEvent(m_CurrentNetWork.m_hMaster, m_CurrentNetWork.HearbeatErrorCallback, IntPtr.Zero);
						m_CurrentNetWork.BootupCallback = OnBootupCallBack;
						acoapi.acoRegBootupEvent(m_CurrentNetWork.m_hNetwork, m_CurrentNetWork.BootupCallback, IntPtr.Zero);
						m_CurrentNetWork.EMCYCallback = OnEmcyEvent;
						m_CurrentNetWork.RecvPDOEvent = OnRecvPDOEvent;
						acoapi.acoRegEmcyEvent(m_CurrentNetWork.m_hMaster, m_CurrentNetWork.EMCYCallback, IntPtr.Zero);
						acoapi.acoRegRecvPDOEvent(m_CurrentNetWork.m_hMaster, m_CurrentNetWork.RecvPDOEvent, IntPtr.Zero);
						m_CurrentNetWork.PreoperationalCallback = OnPreOperational;
						m_CurrentNetWork.OperationalCallback = OnOperational;
						m_CurrentNetWork.StopCallback = OnStop;
						acoapi.acoRegGeneralEvent(m_CurrentNetWork.m_hMaster, acoapi.e_GeneralEventType.et_STATE_PREOPERATIONAL, m_CurrentNetWork.PreoperationalCallback, IntPtr.Zero);
						acoapi.acoRegGeneralEvent(m_CurrentNetWork.m_hMaster, acoapi.e_GeneralEventType.et_STATE_OPERATIONAL, m_CurrentNetWork.OperationalCallback, IntPtr.Zero);
						acoapi.acoRegGeneralEvent(m_CurrentNetWork.m_hMaster, acoapi.e_GeneralEventType.et_STATE_STOPPED, m_CurrentNetWork.StopCallback, IntPtr.Zero);
					}
					else
					{
						m_portManger.mainForm.txtInfor.Items.Add("Error: Import EDS file failed!Error code:0x" + string.Format("{0:X}", ret) + "," + Objdict.ErrorCode_Hashtable[ret]);
						MessageBox.Show("Error: Import EDS file failed!\nError code:0x" + string.Format("{0:X}", ret) + "," + Objdict.ErrorCode_Hashtable[ret], "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Hand);
						return false;
					}
				}
				else
				{
					return false;
				}
				// The master's table is built from the configuration port, each slave's from its
				// copy's port.
				m_portManger.buildMappingTable(m_CurrentNetWork.m_MasterNode.canPort);
				foreach (CanTreeNode node in n.m_SlavesNode.Nodes)
				{
					CanTreeNode slaveClone = (CanTreeNode)node.Clone();
					m_CurrentNetWork.m_rMasterNode.Nodes.Add(slaveClone);
					m_portManger.buildMappingTable(slaveClone.canPort);
					slaveClone.canPort.PDOMsgCount = 0;
					edsFileName = Path.Combine(directoryInfo.FullName, n.m_NetWorkName + "_" + node.canPort.m_nodeID + ".eds");
					// acoNetworkAddSlave signals failure with 0, unlike the status codes above
					// where 0 means success. The first slave that fails to export or join stops
					// the build.
					if (!m_portManger.ExportEDSFile(node.canPort, edsFileName) || acoapi.acoNetworkAddSlave(m_CurrentNetWork.m_hNetwork, node.canPort.m_nodeID, edsFileName) == 0)
					{
						return false;
					}
				}
			}
			return true;
		}

		public bool StartNetWork(CANopenNetwork netWork)
		{
			// CheckNetWorkSetting puts the slave IDs in the used table, where OnRecvPDOEvent finds
			// the sending slave.
			if (CheckNetWorkSetting(netWork) && netWork.netState != acoapi.e_acoNodeState.ns_Operational)
			{
				// A network already marked operational is not started again, and the call returns
				// false.
				uint ret = acoapi.acoStartNetwork(netWork.m_hNetwork);
				if (ret == 0)
				{
					m_portManger.mainForm.treeViewNetwork.SelectedNode = netWork.m_rMasterNode;
					netWork.netState = acoapi.e_acoNodeState.ns_Operational;
					m_portManger.mainForm.txtInfor.Items.Add("Success: the network " + netWork.m_NetWorkName + " start successfully");
					return true;
				}
				// On a failed start the network handle is released, and the state stays as it was.
				acoapi.acoFreeNetwork(netWork.m_hNetwork);
				m_portManger.mainForm.txtInfor.Items.Add("Error: Error code:0x" + string.Format("{0:X}", ret) + "," + Objdict.ErrorCode_Hashtable[ret]);
				MessageBox.Show("Error: Error code:0x" + string.Format("{0:X}", ret) + "," + Objdict.ErrorCode_Hashtable[ret], "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return false;
			}
			return false;
		}

		/// <summary>
		/// Opens and starts each network in turn; false when one of them did not open or start.
		/// </summary>
		public bool StartAllNetWork()
		{
			bool result = true;
			foreach (CANopenNetwork network in m_CANopenNetworks.Values)
			{
				if (!opennetwork(network))
				{
					result = false;
				}
				if (!StartNetWork(network))
				{
					result = false;
				}
			}
			return result;
		}

		public bool CloseNetWork(CANopenNetwork netWork)
		{
			try
			{
				// The run-time root is taken out of the network view and dropped, so the next
				// buildnetwork makes it again. If the network was never built this throws and the
				// method returns false before any library call.
				netWork.m_rMasterNode.Nodes.Clear();
				netWork.m_rMasterNode.Remove();
				netWork.m_rMasterNode = null;
				acoapi.acoStopNode(netWork.m_hMaster);
				netWork.isNetOpen = false;
				// The network is stopped and freed only if it is running; the master is stopped
				// and its CAN port closed in every case.
				if (netWork.netState == acoapi.e_acoNodeState.ns_Operational)
				{
					acoapi.acoStopNetwork(netWork.m_hNetwork);
					acoapi.acoFreeNetwork(netWork.m_hNetwork);
				}
				netWork.netState = acoapi.e_acoNodeState.ns_Stopped;
				acoapi.acoCloseCANPort(netWork.m_hMaster);
			}
			catch
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Closes every network and ignores each result.
		/// </summary>
		public bool CloseAllNetWork()
		{
			foreach (CANopenNetwork network in m_CANopenNetworks.Values)
			{
				CloseNetWork(network);
			}
			return false;
		}

		/// <summary>
		/// Stops every network not already stopped and marks it stopped, so StartNetWork will start
		/// it again.
		/// </summary>
		public bool StopAllNetWork()
		{
			foreach (CANopenNetwork network in m_CANopenNetworks.Values)
			{
				if (network.netState != acoapi.e_acoNodeState.ns_Stopped)
				{
					acoapi.acoStopNetwork(network.m_hNetwork);
					network.netState = acoapi.e_acoNodeState.ns_Stopped;
				}
			}
			return false;
		}
	}
}
