Imports RalnoRo.WinForms


Namespace TaxCapitalGain.Editor

	Public Class View
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As Layout.Panels.LayoutPanel
			Dim viewSections As New List(Of Layout.Views.ViewSection)
			viewSections.Add(New Layout.Views.ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 88
			})

			With viewSections(0)
				.AddViewColumn(New Layout.Views.ViewColumn() With {
					.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
					.BackColor = MAINFORMSV.ApplicationColor,
					.ForeColor = MAINFORMSV.ForeColor,
					.Padding = New Padding(10, 10, 10, 10)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 32
				})
				.ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.HeaderPanelTitleLabel,
					.WidthSizeType = SizeType.Percent,
					.Width = 100
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 32
				})
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
					.WidthSizeType = SizeType.Percent,
					.Width = 100
				})
			End With

			viewSections.Add(New Layout.Views.ViewSection())

			With viewSections(1)
				.AddViewColumn(New Layout.Views.ViewColumn() With {
					.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.ViewCells = New List(Of Layout.Views.ViewCell) From {
						New Layout.Views.ViewCell() With {
							.Control = GetMainPanel(),
							.Padding = New Padding(5, 0, 5, 0)
						}
					}
				})
			End With

			Return New Layout.Panels.LayoutPanel(viewSections) With {
				.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
			}
		End Function

		Private Function GetMainPanel() As Layout.Panels.Panel
			Dim viewSections As New List(Of Layout.Views.ViewSection)
			viewSections.Add(New Layout.Views.ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 281
			})

			With viewSections(0)
				.AddViewColumn(New Layout.Views.ViewColumn() With {
					.WidthSizeType = SizeType.Absolute,
					.Width = 600,
					.Padding = New Padding(10, 10, 10, 10)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.ShareNameTextBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.ShareNameTextBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.ShareQtyTextBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.ShareQtyTextBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.TSJTypeIDComboBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.TSJTypeIDComboBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.PurchaseDateDatePicker_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.PurchaseDateDatePicker,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.SaleDateDatePicker_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.SaleDateDatePicker,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.CountryIDComboBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.CountryIDComboBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.CurrencyIDComboBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(6).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.CurrencyIDComboBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.PurchasePriceTextBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(7).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.PurchasePriceTextBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 29
				})
				.ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.SalePriceTextBox_Label,
					.WidthSizeType = SizeType.Absolute,
					.Width = 190,
					.Padding = New Padding(0, 0, 0, 6)
				})
				.ViewColumns(0).ViewRows(8).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.SalePriceTextBox,
					.WidthSizeType = SizeType.Percent,
					.Width = 100,
					.Padding = New Padding(0, 0, 0, 6)
				})
			End With

			viewSections.Add(New Layout.Views.ViewSection() With {
				.HeightSizeType = SizeType.Absolute,
				.Height = 55
			})

			With viewSections(1)
				.AddViewColumn(New Layout.Views.ViewColumn() With {
					.Padding = New Padding(5, 0, 5, 10)
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 5
				})
				.ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = New Controls.Separators.Separator
				})

				.ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
					.HeightSizeType = SizeType.Absolute,
					.Height = 40
				})
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell)
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.MainDeleteButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 100,
					.Padding = New Padding(0, 10, 10, 0)
				})
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.MainCancelButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 100,
					.Padding = New Padding(0, 10, 10, 0)
				})
				.ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
					.Control = _cfg.Fields.MainSaveButton,
					.WidthSizeType = SizeType.Absolute,
					.Width = 100,
					.Padding = New Padding(0, 10, 0, 0)
				})
			End With

			Return New Layout.Panels.Panel(viewSections)
		End Function

	End Class

End Namespace
