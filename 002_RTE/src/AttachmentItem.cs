using System;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Collections;

namespace RTE 
{
	/// <summary>
	/// Represents one file of UploadAttachments.
	/// </summary>
	[PersistChildren(false)]
	[ParseChildren(true)]
	[ToolboxItem(false)]
	internal class AttachmentItem : Control, INamingContainer, IPostBackEventHandler
	{
		/// <summary>
		/// Owning control; its _table holds the rendered items, and removing an item from it drops
		/// it from the list.
		/// </summary>
		internal UploadAttachments _parent;
		private HtmlInputCheckBox _checkbox;
		private Guid _fileguid;
		private string _temppath;
		private string _filename;
		private Control _templateContainer;
		private bool _iscustom = false;
		/// <summary>
		/// Stays -1 until InitProperties has read a size from a provider.
		/// </summary>
		private int _filesize = -1;
		
		/// <summary>
		/// Placeholders for string.Format in Render: {0} HTML-encoded file name, {1} DirtyText or
		/// empty for custom files, {2} size string, {3} file guid.
		/// </summary>
		internal string TextTemplate = "{0}{1} ({2})";
		internal string DirtyText = "*" ;

		protected internal AttachmentItem(UploadAttachments parent)
		{
			_parent = parent;
			_checkbox = new HtmlInputCheckBox();
			// A fixed ID keeps the checkbox's posted value tied to the same control across
			// postbacks.
			_checkbox.ID = "_ItemCB";
			// New items start checked, so ShouldSave is true for them until the user clears the
			// box.
			_checkbox.Checked = true;
			// Raised only on postback, when the posted check state differs from the view-state
			// value.
			_checkbox.ServerChange += new EventHandler(_checkbox_ServerChange);
			Controls.Add(_checkbox);
		}

		/// <summary>
		/// Gets or set the check state of attachment item.
		/// </summary>
		public bool Checked 
		{
			get
			{
				return _checkbox.Checked;
			}
			set 
			{
				_checkbox.Checked = value;
			}
		}
		
		private void _checkbox_ServerChange(object sender, EventArgs e)
		{
			_parent.FireAttachmentCheckChanged(new AttachmentItemEventArgs(this));
		}

		/// <summary>
		/// Returns InitProperties' result, so false means the file was not found, or was not dirty
		/// in the uploader provider.
		/// </summary>
		internal bool SetGuid(Guid value, bool custom) 
		{
			_fileguid = value;
			_iscustom = custom;
			return InitProperties();
		}

		/// <summary>
		/// Return value decides whether the item is kept after LoadViewState. Custom files: true
		/// when the file exists. Uploader files: the provider's dirty flag, or false when GetInfo
		/// fails.
		/// </summary>
		protected virtual bool InitProperties() 
		{
			if(_iscustom) 
			{
				_parent.CheckCustomProvider();
				object conn = _parent._customProvider.OpenQuery(_fileguid);
				try
				{
					if(!_parent._customProvider.FileExists(_fileguid,conn)) return false;
					// HasTempPath returns a path or null. CopyTo and MoveTo take the direct file
					// path only when it is not null.
					_temppath = _parent._customProvider.HasTempPath(_fileguid,conn);
					_filename = _parent._customProvider.GetFileName(_fileguid,conn);
					_filesize = _parent._customProvider.GetFileSize(_fileguid,conn);
				}
				finally{ _parent._customProvider.CloseQuery(conn); }
				return true;
			}
			else 
			{
				bool dirty;				
				UploaderProvider prov = _parent.GetUploaderProvider();
				if(prov.SupportFS) 
				{
					// When SupportFS is false, _temppath is never set here, so GetTempFilePath
					// returns null.
					_temppath = prov.GetFSPath(FileGuid);
				}
				
				if(prov.GetInfo(FileGuid, out _filename,out _filesize,out dirty)) return dirty;
				else return false;
			}
		}

		protected override object SaveViewState()
		{
			// The slot order here must match the casts in LoadViewState.
			object[] res = new object[3];
			res[0] = base.SaveViewState();
			res[1] = _fileguid ;
			res[2] = _iscustom;
			return res;
		}
		
		protected override void LoadViewState(object savedState)
		{
			object[] state = (object[]) savedState;
			base.LoadViewState(state[0]);
			_fileguid = (Guid)state[1];
			_iscustom = (bool)state[2];
			// File properties are not kept in view state. They are read again from the provider on
			// every postback, using the restored guid.
			bool dirty = InitProperties();
			if(!dirty) 
			{
				// The item drops itself from the list when InitProperties returns false, and the
				// item count is refreshed.
				_parent._table.Controls.Remove(this);
				_parent.UpdateItemCount();
			}
		}
		
		/// <summary>
		/// Global unique identifier of uploaded attachment;
		/// </summary>
		public Guid FileGuid 
		{
			get
			{
				return _fileguid;
			}
		}
		
		/// <summary>
		/// Custom attachment store in custom provider.
		/// </summary>
		public bool IsCustom 
		{
			get
			{
				return _iscustom;
			}
		}

		/// <summary>
		/// Indicates whether this provider supports GetPath.
		/// </summary>
		public bool ProviderSupportFS 
		{
			get
			{
				UploaderProvider prov = _parent.GetUploaderProvider();
				return prov.SupportFS;
			}
		}
		/// <summary>
		/// If underlying provider support file system, this method 
		/// return the path of the attachment.
		/// </summary>
		/// <returns>The file path. If the provider doesn't support file system, 
		/// will return null.</returns>
		public string GetTempFilePath()
		{
			return _temppath;
		}

		/// <summary>
		/// File name of attachment file.
		/// </summary>
		public string FileName 
		{
			get
			{
				return _filename;
			}
		}

		/// <summary>
		/// Size of file.
		/// </summary>
		public int FileSize 
		{
			get
			{
				return _filesize;
			}
		}

		/// <summary>
		/// Indicates this file should be save in database. (Checked and not IsCustom) 
		/// </summary>
		public bool ShouldSave 
		{
			get
			{
				return Checked && !IsCustom;
			}
		}

		/// <summary>
		/// Retrieves additional attachment information sent from client.
		/// </summary>
		public string ClientData
		{
			get
			{
				// Never returns null; a missing value reads as "".
				object val = ViewState["ClientData"];
				return val==null?"":(string)val;
			}
			set
			{
				ViewState["ClientData"] = value;
			}
		}

		/// <summary>
		/// Get custom data of attachment.
		/// </summary>
		/// <param name="key">Data key</param>
		/// <returns>Data value</returns>
		public string GetCustomData(string key)
		{
			// The "CustomData-" prefix keeps custom keys apart from the "ClientData" entry in the
			// same ViewState.
			return ViewState["CustomData-" + key ] as string ;
		}

		/// <summary>
		/// Set custom data of attachment.
		/// </summary>
		/// <param name="key">Data key</param>
		/// <param name="value">Data value. Only string value is allowed.</param>
		public void SetCustomData(string key, string value)
		{
			ViewState["CustomData-" + key] =  value ;
		}

		/// <summary>
		/// Delete file and remove it from database. This operation can't be canceled.
		/// </summary>
		public void Delete()
		{
			DoDelete();
		}

		/// <summary>
		/// Returns the stream of attachment.
		/// </summary>
		public Stream OpenStream() 
		{
			if(_iscustom) 
			{
				_parent.CheckCustomProvider();
				object conn = _parent.CustomProvider.OpenQuery(FileGuid);
				try
				{
					return _parent.CustomProvider.OpenFileStream(FileGuid,conn);
				}
				finally
				{
					_parent.CustomProvider.CloseQuery(conn);
				}
			}
			else
			{
				return _parent.GetUploaderProvider().OpenStream(FileGuid);
			}
		}

		/// <summary>
		/// Copy file to another location.
		/// </summary>
		/// <param name="newpath">File path of target location.</param>
		public void CopyTo(string newpath) 
		{
			if(newpath == null) throw new ArgumentNullException("newpath");
			// The path is made full once here, and both the custom branch and the provider call
			// use it.
			newpath = Util.GetFullPath(newpath);
			if(_iscustom) 
			{
				_parent.CheckCustomProvider();
				object conn = _parent.CustomProvider.OpenQuery(FileGuid);
				try
				{
					string temp = _parent.CustomProvider.HasTempPath(FileGuid , conn);
					if(temp!=null)
					{
						// Overwrites an existing target file.
						System.IO.File.Copy(temp, newpath, true);
					}
					else
					{
						using(Stream pstream = _parent.CustomProvider.OpenFileStream(FileGuid,conn))
						{
							using(Stream udstream = new System.IO.FileStream(newpath,System.IO.FileMode.Create,System.IO.FileAccess.Write)) 
							{
								// Copies in 64 KB chunks. A read of 0 or fewer bytes, or an
								// EndOfStreamException, ends the copy.
								byte[] buffer = new byte[65536];
								while(true) 
								{
									int read;
									try
									{
										read= pstream.Read(buffer,0,buffer.Length);
									}
									catch(System.IO.EndOfStreamException)
									{
										break;
									}
									if(read <=0) break;
									udstream.Write(buffer,0,read);
								}
							}
						}
					}
				}
				finally
				{
					_parent.CustomProvider.CloseQuery(conn);
				}
			}
			else
			{
				UploaderProvider pr = _parent.GetUploaderProvider();
				pr.CopyTo(FileGuid, newpath);
			}
		}

		/// <summary>
		/// Move file to another location.
		/// </summary>
		/// <param name="newpath">File path of target location.</param>
		public void MoveTo(string newpath) 
		{
			if(newpath == null ) throw new ArgumentNullException("newpath");
			newpath = Util.GetFullPath(newpath);
			if(_iscustom) 
			{
				_parent.CheckCustomProvider();
				object conn = _parent.CustomProvider.OpenQuery(FileGuid);
				try
				{
					string temp = _parent.CustomProvider.HasTempPath(FileGuid , conn);
					if(temp!=null)
					{
						// With a temp path the file is moved. The stream branch below only writes
						// a copy and leaves the stored file in place.
						System.IO.File.Move(temp, newpath);
					}
					else
					{
						using(Stream pstream = _parent.CustomProvider.OpenFileStream(FileGuid,conn))
						{
							// FileMode.Create truncates an existing target file.
							using(Stream udstream = new System.IO.FileStream(newpath,System.IO.FileMode.Create,System.IO.FileAccess.Write)) 
							{
								byte[] buffer = new byte[65536];
								while(true) 
								{
									int read;
									try
									{
										read= pstream.Read(buffer,0,buffer.Length);
									}
									catch(System.IO.EndOfStreamException)
									{
										break;
									}
									if(read <=0) break;
									udstream.Write(buffer,0,read);
								}
							}
						}
					}
				}
				finally
				{
					_parent.CustomProvider.CloseQuery(conn);
				}
			}
			else 
			{
				UploaderProvider pr = _parent.GetUploaderProvider();
				pr.MoveTo(FileGuid, newpath);
			}
		}

		/// <summary>
		/// Remove the file from the list of files(remove from view state only).
		/// Temp file will not be delete. This operation can't be canceled.
		/// </summary>
		public void Remove()
		{
			DoRemove();
		}

		/// <summary>
		/// Hide the item and clear the Checked property to false.
		/// </summary>
		public void HideAndUncheck() 
		{
			// Clears Checked first, so the hidden item is no longer ShouldSave.
			this.Checked = false;
			Visible = false;
		}

		/// <summary>
		/// Switch the item to a file stored in the custom provider. The temporary
		/// file is deleted if the item was not custom yet.
		/// </summary>
		/// <param name="newguid">New guid of file.</param>
		public void ChangeToCustom(Guid newguid) 
		{
			DoChangeToCustom(newguid);
		}

		internal void DoDelete() 
		{
			if(_iscustom) 
			{
				object conn  = _parent._customProvider.OpenQuery(_fileguid);
				try
				{
					_parent._customProvider.DeleteFile(_fileguid,conn);
				}
				finally
				{
					_parent._customProvider.CloseQuery(conn);
				}
			}
			else 
			{
				_parent.GetUploaderProvider().Delete(FileGuid);
			}
			// The item is removed from the list only after the provider delete returns. If the
			// delete throws, the item stays listed.
			_parent._table.Controls.Remove(this);
			_parent.UpdateItemCount();
		}

		internal void DoRemove() 
		{
			// Removes the item from the list only; no provider is called, so the stored file
			// remains.
			_parent._table.Controls.Remove(this);
			_parent.UpdateItemCount();
		}

		internal void DoChangeToCustom(Guid guid) 
		{
			if(!_iscustom) 
			{
				// Deletes the temp upload before the item switches to the custom guid. An item
				// that is already custom keeps its old custom file.
				_parent.GetUploaderProvider().Delete(FileGuid);
			}
			SetGuid(guid, true);
		}
		
		public AttachmentItem DataItem 
		{
			get {return this;}
		}

		protected override void OnDataBinding(EventArgs e)
		{
			base.OnDataBinding (e);
			_parent.FireAttachmentDataBound(new AttachmentItemEventArgs(this));
		}

		internal void DoApplyTemplate(ITemplate template)
		{
			// The container is added to Controls before the template is instantiated into it, so
			// template controls join the control tree and view state.
			_templateContainer = new Control();
			Controls.Add(_templateContainer);
			template.InstantiateIn(_templateContainer);
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// Without a template the position defaults to AnotherCell, and that branch still
			// checks _templateContainer before rendering.
			AttachmentItemTemplatePosition templatePosition = AttachmentItemTemplatePosition.AnotherCell ;
			if(_templateContainer!=null) 
			{
				templatePosition = _parent.ItemTemplatePosition;
			}

			// Style attributes must be added before RenderBeginTag so they land on the td being
			// opened.
			if(_parent._itemCellStyle!=null) _parent._itemCellStyle.AddAttributesToRender(writer);
			writer.RenderBeginTag(HtmlTextWriterTag.Td);
			if(_parent.ShowFileIcons) 
			{
				writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveUrl( UploaderProject.GetResourceHandler(Context) + "?type=file&file=circle.png"));
				writer.AddAttribute(HtmlTextWriterAttribute.Border, "0");
				writer.AddAttribute(HtmlTextWriterAttribute.Width, "16");
				writer.AddAttribute(HtmlTextWriterAttribute.Height, "16");
				writer.RenderBeginTag(HtmlTextWriterTag.Img);
				writer.RenderEndTag();
			}
			if(_templateContainer!=null && templatePosition== AttachmentItemTemplatePosition.BeforeCheckBox) 
			{
				_templateContainer.RenderControl(writer);
			}
			if(!_parent.ShowCheckBoxes) 
			{
				// The checkbox is still rendered, in a hidden span, so its state keeps posting
				// back when checkboxes are not shown.
				writer.AddStyleAttribute("display","none");
				writer.RenderBeginTag(HtmlTextWriterTag.Span);
				if(_parent._itemCheckStyle!=null) _parent._itemCheckStyle.AddAttributesToRender(writer);
				_checkbox.RenderControl(writer);
				writer.RenderEndTag();
			}
			else
			{
				if(_parent._itemCheckStyle!=null) _parent._itemCheckStyle.AddAttributesToRender(writer);
				_checkbox.RenderControl(writer);
			}
			if(_templateContainer!=null && templatePosition == AttachmentItemTemplatePosition.AfterCheckBox) 
			{
				_templateContainer.RenderControl(writer);
			}
			writer.RenderEndTag();
			
			if(_parent._itemCellStyle!=null) _parent._itemCellStyle.AddAttributesToRender(writer);
			writer.RenderBeginTag(HtmlTextWriterTag.Td);
			if(_templateContainer != null && templatePosition == AttachmentItemTemplatePosition.BeforeText)
			{
				_templateContainer.RenderControl(writer);
			}
			if(_parent._itemLabelStyle!=null) _parent._itemLabelStyle.AddAttributesToRender(writer);
			writer.RenderBeginTag(HtmlTextWriterTag.Span);
			if(_templateContainer != null && templatePosition == AttachmentItemTemplatePosition.ReplaceText) 
			{
				_templateContainer.RenderControl(writer);
			}
			else
			{
				
				// The file name is HTML-encoded. The size is formatted by Util.GetSizeString;
				// custom files get no dirty marker.
				string res =  string.Format(TextTemplate, HttpUtility.HtmlEncode(FileName), _iscustom?"":DirtyText , Util.GetSizeString(FileSize),  FileGuid);
				writer.Write(res);
			}
			writer.RenderEndTag();
			if(_templateContainer != null&& templatePosition == AttachmentItemTemplatePosition.AfterText) 
			{
				_templateContainer.RenderControl(writer);
			}
			writer.RenderEndTag();

			if(_templateContainer != null && templatePosition == AttachmentItemTemplatePosition.AnotherCell) 
			{
				if(_parent._itemCellStyle!=null) _parent._itemCellStyle.AddAttributesToRender(writer);
				writer.RenderBeginTag(HtmlTextWriterTag.Td);
				_templateContainer.RenderControl(writer);
				writer.RenderEndTag();
			}
			if(_parent.ShowActionButtons) 
			{
				writer.RenderBeginTag(HtmlTextWriterTag.Td);
				if(Page!=null) 
				{
					// The argument "ACTION" must match the string tested in RaisePostBackEvent.
					writer.AddAttribute(HtmlTextWriterAttribute.Href,Page.ClientScript.GetPostBackClientHyperlink(this,"ACTION"));
				}
				writer.AddAttribute(HtmlTextWriterAttribute.Class, "UploaderActionButton");
				writer.RenderBeginTag(HtmlTextWriterTag.A);
				writer.Write(_parent.ActionButtonText);
				writer.RenderEndTag();
				writer.RenderEndTag();
			}
			if(_parent.ShowRemoveButtons)
			{
				writer.RenderBeginTag(HtmlTextWriterTag.Td);
				if(Page!=null) 
				{
					// The argument "REMOVE" must match the string tested in RaisePostBackEvent.
					writer.AddAttribute(HtmlTextWriterAttribute.Href,Page.ClientScript.GetPostBackClientHyperlink(this,"REMOVE"));
				}
				writer.AddAttribute(HtmlTextWriterAttribute.Class, "UploaderRemoveButton");
				writer.RenderBeginTag(HtmlTextWriterTag.A);
				writer.Write(_parent.RemoveButtonText);
				writer.RenderEndTag();
				writer.RenderEndTag();
			}
		}
		
		void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
		{
			// Behavior comes from the parent's setting, and the parent's handlers may change it
			// before it is acted on below.
			AttachmentItemEventArgs args = new AttachmentItemEventArgs(this);
			if(eventArgument == "REMOVE")
			{
				args.Behavior = _parent.RemoveButtonBehavior;
				_parent.OnAttachmentRemoveClicked(args);
			}
			if(eventArgument == "ACTION") 
			{
				args.Behavior = _parent.ActionButtonBehavior;
				_parent.OnAttachmentActionClicked(args);
			}
			// AutoRemove becomes a hide for custom files and a delete for temp uploads.
			if(args.Behavior == AttachmentItemBehavior.AutoRemove )
			{
				if(this.IsCustom) args.Behavior = AttachmentItemBehavior.HideAndUncheck;
				else args.Behavior = AttachmentItemBehavior.Delete;
			}
			if(args.Behavior == AttachmentItemBehavior.HideAndUncheck)
			{
				// The state is captured before hiding, so the check-changed event fires only if
				// the item was actually checked.
				bool chk = Checked;
				this.HideAndUncheck();
				if(chk) _parent.FireAttachmentCheckChanged(args);
				_parent.OnAttachmentHided(args);
			}
			if(args.Behavior == AttachmentItemBehavior.Delete)
			{
				this.Delete();
			}
		}
	}

	
	/// <summary>
	/// Manage AttachmentItems of UploadAttachment.
	/// </summary>
	internal class AttachmentItemCollection : ICollection
	{
		private UploadAttachments _parent;
		internal AttachmentItemCollection(UploadAttachments parent)
		{
			_parent = parent;
		}
		
		/// <summary>
		/// Add an attachment item from a stream.
		/// </summary>
		/// <param name="filesize">Size of file.</param>
		/// <param name="filename">Name of file.</param>
		/// <param name="stream">File content.</param>
		public void Add(int filesize, string filename, Stream stream)
		{
			_parent.Upload(filesize,filename,stream); 
		}

		/// <summary>
		/// Retrieves item of specified index.
		/// </summary>
		/// <param name="index">Index of item to retrieve.</param>
		public AttachmentItem this[int index] 
		{
			get
			{
				return _parent._table[index];
			}
		}

		/// <summary>
		/// Retrieves the array of all items.
		/// </summary>
		/// <returns></returns>
		public AttachmentItem[] ToArray() 
		{
			// Copies into a new array, so changes the caller makes to it do not touch the table's
			// items.
			AttachmentItem[] res = _parent._table.GetItems();
			AttachmentItem[] res2 = new AttachmentItem[res.Length];
			for(int i=0 ;i<res.Length;i++) res2[i]= res[i] ;
			return res2;
		}

		/// <summary>
		/// Copy items to another array.
		/// </summary>
		/// <param name="array">Array to copy.</param>
		/// <param name="index">Index in the target array of the first item.</param>
		public void CopyTo(Array array, int index)
		{
			AttachmentItem[] res = _parent._table.GetItems();
			// Writes res.Length entries starting at index in the target array.
			for(int i=res.Length,j=0; j<i; j++)
			{
				array.SetValue(res[j], index+j);
			}
		}

		/// <summary>
		/// Number of items in Collection.
		/// </summary>
		public int Count
		{
			get
			{
				// Comes from the parent rather than counting _table.Controls.
				return _parent.GetAttachmentCount();
			}
		}

		/// <summary>
		/// Indicates whether this collection is in sync with data source.
		/// </summary>
		public bool IsSynchronized 
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Value to synchronize access to this object.
		/// </summary>
		public object SyncRoot 
		{
			get
			{
				return _parent._table.Controls.SyncRoot;
			}
		}

		public IEnumerator GetEnumerator()
		{
			ItemEnumerator res = new ItemEnumerator();
			res._ctrls = _parent._table.Controls.GetEnumerator();
			return res;
		}

		private class ItemEnumerator : IEnumerator 
		{
			public IEnumerator _ctrls ;

			public object Current
			{
				get
				{
					object cur = _ctrls.Current ;
					// A null current element is passed through without a cast.
					if(cur == null) return cur;
					else return (AttachmentItem) cur;
				}
			}
			public bool MoveNext()
			{
				return _ctrls.MoveNext();
			}
			
			public void Reset()
			{
				_ctrls.Reset();
			}
		}
	
	
	}
}
