// Client side of the RTE uploader (UploaderBase, MvcUploader): posts each chosen file with
// XMLHttpRequest to the upload URL and runs the server's answer
// (CurrentUpload.UploadOK / UploadError / UploadNoFile).
(function () {
	if (window.RTE_AjaxUploader_Initialize) return;
	function byId(id) { return id ? document.getElementById(id) : null; }
	window.RTE_AjaxUploader_Initialize = function (loaderid) {
		var img = byId(loaderid);
		if (!img || img.rteUploader) return;
		var attr = function (n) { return img.getAttribute(n); };
		var hidden = byId(loaderid.replace(/_Loader$/, ''));
		var button = byId(attr('InsertButtonID')), panel = byId(attr('ProgressCtrlID'));
		var text = byId(attr('ProgressTextID')) || panel, cancel = byId(attr('CancelButtonID'));
		var queue = [], xhr = null, uploaded = 0, count = parseInt(attr('UploadedFileCount') || '0', 10);
		var limit = parseInt(attr('MaxFilesLimit') || '-1', 10);
		var url = attr('UploadUrl') || location.href.split('#')[0];
		url += (url.indexOf('?') == -1 ? '?' : '&') + 'UseUploadModule=1&_Namespace=RTE&PageUpload=1'
			+ '&UploaderID=' + encodeURIComponent(attr('UniqueID'))
			+ '&ContextValue=' + encodeURIComponent(attr('ContextValue') || '');
		img.rteUploader = true;
		if (!button) {
			button = document.createElement('button');
			button.type = 'button';
			button.innerHTML = attr('InsertText') || attr('InserText') || 'Upload';
			img.parentNode.insertBefore(button, img.nextSibling);
		}
		var answer = {
			UploadOK: function (id, guid, data) { hidden.value += (hidden.value ? '/' : '') + guid; uploaded++; count++; },
			UploadError: function (id, msg, data) { alert(msg); },
			UploadNoFile: function (id) { }
		};
		function show(on, msg) {
			if (panel) panel.style.display = on ? '' : 'none';
			if (text && msg) text.innerHTML = msg;
		}
		function next() {
			var file = queue.shift();
			if (!file) {
				show(false);
				xhr = null;
				if (uploaded && attr('PostBackEventReference')) eval(attr('PostBackEventReference'));
				return;
			}
			var data = new FormData();
			data.append('file', file, file.name);
			xhr = new XMLHttpRequest();
			xhr.open('POST', url + '&_UploadID=' + new Date().getTime(), true);
			xhr.upload.onprogress = function (e) {
				if (e.lengthComputable) show(true, (attr('UploadingMsg') || 'Uploading..') + ' ' + file.name + ' ' + Math.round(e.loaded * 100 / e.total) + '%');
			};
			xhr.onload = function () {
				var m = /<script[^>]*>([\s\S]*?)<\/script>/i.exec(xhr.responseText);
				if (m) new Function('window', m[1])({ parent: { CurrentUpload: answer } });
				else answer.UploadError('', xhr.status + ' ' + xhr.statusText);
				next();
			};
			xhr.onerror = function () { answer.UploadError('', 'Upload failed'); next(); };
			show(true, (attr('UploadingMsg') || 'Uploading..') + ' ' + file.name);
			xhr.send(data);
		}
		button.onclick = function () {
			if (xhr) return false;
			var input = document.createElement('input');
			input.type = 'file';
			if (attr('MultipleFilesUpload') == '1') input.multiple = true;
			if (attr('Extensions')) input.accept = '.' + attr('Extensions').split(',').join(',.');
			input.onchange = function () {
				var files = input.files;
				if (limit > 0 && count + files.length > limit) {
					alert((attr('MaxFilesLimitMsg') || 'The maximum number of files allowed to be uploaded is set to {0}.').replace('{0}', limit));
					return;
				}
				for (var i = 0; i < files.length; i++) queue.push(files[i]);
				uploaded = 0;
				next();
			};
			input.click();
			return false;
		};
		if (cancel) cancel.onclick = function () {
			queue = [];
			if (xhr) xhr.abort();
			show(false);
			xhr = null;
			return false;
		};
	};
})();
